Partial Public Class ConnectingWindow
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Being WithEvents, each field rewires any Handles clause in this class when it is assigned.
    ''' Setting a new control moves those handlers to it, and while a field is Nothing its handlers
    ''' are attached to nothing. Friend scope lets any code in this assembly reach these controls,
    ''' not just this view.
    ''' </summary>
    Friend WithEvents ButtonRoutingGateWayNicExitMode2GaldeNia As System.Windows.Controls.Button
    Friend WithEvents ButtonRoutingGateWayNicSelectMode2GaldeNia As System.Windows.Controls.Button
    Friend WithEvents GridRoutingGateWayNicMode2Stream As System.Windows.Controls.Grid
    Friend WithEvents TextBlockRoutingGateWayNicMode2Stream As System.Windows.Controls.TextBlock
    Friend WithEvents CardListBoxRoutingGateWayNicMode2Stream As MaterialDesignThemes.Wpf.Card
    Friend WithEvents ListBoxRoutingGateWayNicMode2Stream As System.Windows.Controls.ListBox
    Friend WithEvents ButtonRoutingGateWayNicExitMode2Stream As System.Windows.Controls.Button
    Friend WithEvents ButtonRoutingGateWayNicSelectMode2Stream As System.Windows.Controls.Button
    Friend WithEvents GridRegionChangeInfo As System.Windows.Controls.Grid
    Friend WithEvents TextBlockRegionChangeInfo As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonRegionChangeInfoArticles As System.Windows.Controls.Button
    Friend WithEvents ButtonRegionChangeInfoExit As System.Windows.Controls.Button
    Friend WithEvents GridStreamerModeInfo As System.Windows.Controls.Grid
    Friend WithEvents TextBlockStreamerModeInfo As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonStreamerModeInfoArticles As System.Windows.Controls.Button
    Friend WithEvents ButtonStreamerModeInfoExit As System.Windows.Controls.Button
    Friend WithEvents GridTurboModeInfo As System.Windows.Controls.Grid
    Friend WithEvents TextBlockTurboModeInfo As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonTurboModeInfoArticles As System.Windows.Controls.Button
    Friend WithEvents ButtonTurboModeInfoExit As System.Windows.Controls.Button
    Friend WithEvents GridConnectionTypeInfo As System.Windows.Controls.Grid
    Friend WithEvents TextBlockConnectionTypeInfo As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonConnectionTypeInfoArticles As System.Windows.Controls.Button
    Friend WithEvents ButtonConnectionTypeInfoExit As System.Windows.Controls.Button
    Friend WithEvents GridLock As System.Windows.Controls.Grid
    Friend WithEvents TextBlockLockText As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' A PasswordBox exposes Password as a plain property rather than a dependency property, so it
    ''' cannot be data-bound. Any check of this box against the repeat box has to read both values
    ''' in code.
    ''' </summary>
    Friend WithEvents PasswordBoxLockPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents PasswordBoxLockRepeatPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents ButtonLockSetLockPass As System.Windows.Controls.Button
    Friend WithEvents ButtonLockExit As System.Windows.Controls.Button
    Friend WithEvents GridUnlock As System.Windows.Controls.Grid
    Friend WithEvents TextBlockUnlockText As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' The same limit applies here: the entered password can only be read in code, not through a
    ''' binding.
    ''' </summary>
    Friend WithEvents PasswordBoxUnlockPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents ButtonUnlockLockPass As System.Windows.Controls.Button
    Friend WithEvents ButtonUnlockExit As System.Windows.Controls.Button
    Friend WithEvents GridEnterApplication As System.Windows.Controls.Grid
    Friend WithEvents TextBlockEnterApplication As System.Windows.Controls.TextBlock
    Friend WithEvents PasswordBoxEnterApplication As System.Windows.Controls.PasswordBox
    Friend WithEvents ButtonEnterApplication As System.Windows.Controls.Button
    Friend WithEvents GridExitApplication As System.Windows.Controls.Grid
    Friend WithEvents TextBlockExitApplication As System.Windows.Controls.TextBlock
    Friend WithEvents PasswordBoxExitApplication As System.Windows.Controls.PasswordBox
    Friend WithEvents ButtonExitApplication As System.Windows.Controls.Button
    Friend WithEvents ButtonExitApplicationExit As System.Windows.Controls.Button
    Friend WithEvents TextBlockTitle As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonLock As System.Windows.Controls.Button
    Friend WithEvents IconPackLock As MaterialDesignThemes.Wpf.PackIcon
    Friend WithEvents GridNetworkType As System.Windows.Controls.Grid
    Friend WithEvents ComboBoxNetworkType As System.Windows.Controls.ComboBox

End Class
