' Builds this control's visual tree from ConnectingWindow.xaml and binds each named element to the
' member of the same name, matching by reflection instead of one assignment per element. The
' constructor calls InitializeComponent, which loads the XAML, makes it the control's Content and
' then passes it to Connect. Connect walks the class's own non-public instance properties, looks
' each name up in the loaded view, and assigns the element when its type fits, so WithEvents
' handlers on that member start receiving its events at that moment. Along the way it records each
' TextBlock's text in viewTexts, keyed by member name, which is the state its methods share.
Imports IcsManagerLibrary
Imports DnsClient
Imports System.Net.NetworkInformation
Imports System.Drawing
Imports System.Net.Sockets
Imports NETCONLib
Imports MaterialDesignThemes.Wpf
Imports System.Management

Partial Public Class ConnectingWindow
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Connect fills this only when the XAML holds a TextBlock named exactly
    ''' TextBlockSecondaryDNSNameBoth; otherwise it stays Nothing. Its text at connect time is
    ''' stored in viewTexts under that same name.
    ''' </summary>
    Friend WithEvents TextBlockSecondaryDNSNameBoth As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Every type is written with the Global prefix. A namespace inside GaldeNia named System or
    ''' MaterialDesignThemes therefore cannot shadow these types.
    ''' </summary>
    Friend WithEvents TextBlockSecondaryDNSNameBothField As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Grids like this one are matched by name alone. An element with this name that sits in a
    ''' separate namescope, such as inside a template, is not found by FindName, and the member
    ''' stays Nothing.
    ''' </summary>
    Friend WithEvents GridConsoleIPSettingsMode1 As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockPrimaryDNSNameConsoleMode1 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents TextBlockPrimaryDNSNameConsoleMode1Field As Global.System.Windows.Controls.TextBlock

    Friend WithEvents TextBlockSecondaryDNSNameConsoleMode1 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents TextBlockSecondaryDNSNameConsoleMode1Field As Global.System.Windows.Controls.TextBlock

    Friend WithEvents GridSharingStatusInstructions As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockInstruction As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ButtonVisitInstructionPS As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonVisitInstructionXbox As Global.System.Windows.Controls.Button

    Friend WithEvents TextBlockConsoleNetFailed As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ButtonVisitConsoleNetFailedFaq As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonSharingStatusOK As Global.System.Windows.Controls.Button

    Friend WithEvents GridServerMessage As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockServerMessage As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ButtonServerMessageLink As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonServerMessageOK As Global.System.Windows.Controls.Button

    Friend WithEvents GridAdminTelegramIntro As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockAdminTelegramIntro As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ButtonAdminTelegramIntroVisitFaq As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonAdminTelegramIntroVisitInstructions As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonAdminTelegramIntroVisitArticles As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonAdminTelegramIntroVisitAdminTelegram As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonAdminTelegramIntroVisitChannelTelegram As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonAdminTelegramIntroExit As Global.System.Windows.Controls.Button

    Friend WithEvents GridInternalPingInfo As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockInternalPingInfo As Global.System.Windows.Controls.TextBlock

    Friend WithEvents ButtonInternalPingInfoArticles As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonInternalPingInfoExit As Global.System.Windows.Controls.Button

    Friend WithEvents GridRoutingGateWayMode As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockRoutingGatewayMode As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' A ComboBox is not a TextBlock, so Connect only assigns it and copies none of its items or
    ''' text into viewTexts.
    ''' </summary>
    Friend WithEvents ComboBoxRoutingGatewayMode As Global.System.Windows.Controls.ComboBox

    Friend WithEvents ImageGifRoutingGatewayMode1 As Global.System.Windows.Controls.Image

    Friend WithEvents ImageGifRoutingGatewayMode2 As Global.System.Windows.Controls.Image

    Friend WithEvents ButtonRoutingGatewayModeExit As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonRoutingGatewayModeSelect As Global.System.Windows.Controls.Button

    Friend WithEvents GridRoutingGateWayNicMode1 As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockRoutingGateWayNicMode1 As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' This Card is the MaterialDesignThemes.Wpf type and wraps the ListBox declared after it. The
    ''' Mode2GaldeNia group repeats the same Card and ListBox pairing.
    ''' </summary>
    Friend WithEvents CardListBoxRoutingGateWayNicMode1 As Global.MaterialDesignThemes.Wpf.Card

    ''' <summary>
    ''' The ListBox and its wrapping Card are matched separately, so either can be bound while the
    ''' other stays Nothing if only one name exists in the XAML.
    ''' </summary>
    Friend WithEvents ListBoxRoutingGateWayNicMode1 As Global.System.Windows.Controls.ListBox

    Friend WithEvents ButtonRoutingGateWayNicExitMode1 As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonRoutingGateWayNicSelectMode1 As Global.System.Windows.Controls.Button

    Friend WithEvents GridRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.TextBlock

    Friend WithEvents CardListBoxRoutingGateWayNicMode2GaldeNia As Global.MaterialDesignThemes.Wpf.Card

    Friend WithEvents ListBoxRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.ListBox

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
    ''' Connect never reads PasswordBox content; only TextBlock elements feed viewTexts, so the
    ''' password boxes in these groups add nothing to it.
    ''' </summary>
    Friend WithEvents PasswordBoxLockPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents PasswordBoxLockRepeatPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents ButtonLockSetLockPass As System.Windows.Controls.Button
    Friend WithEvents ButtonLockExit As System.Windows.Controls.Button
    Friend WithEvents GridUnlock As System.Windows.Controls.Grid
    Friend WithEvents TextBlockUnlockText As System.Windows.Controls.TextBlock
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
    ''' <summary>
    ''' The field type is the MaterialDesignThemes PackIcon, and Connect's type test leaves this
    ''' Nothing if the element with this name is of any other class.
    ''' </summary>
    Friend WithEvents IconPackLock As MaterialDesignThemes.Wpf.PackIcon
    Friend WithEvents GridNetworkType As System.Windows.Controls.Grid
    Friend WithEvents ComboBoxNetworkType As System.Windows.Controls.ComboBox
    Friend WithEvents ComboBoxRoute As System.Windows.Controls.ComboBox
    Friend WithEvents TextBlockConnectingUsename As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' This is a TextBox, not a TextBlock, so its initial text is not kept in viewTexts even though
    ''' the neighbouring labels' texts are.
    ''' </summary>
    Friend WithEvents TextBoxConnectingUsename As System.Windows.Controls.TextBox
    Friend WithEvents TextBlockConnectingPassword As System.Windows.Controls.TextBlock
    Friend WithEvents PasswordBoxConnectingPassword As System.Windows.Controls.PasswordBox
    Friend WithEvents CheckBoxRememberMe As System.Windows.Controls.CheckBox
    Friend WithEvents ButtonHelpConnectionType As System.Windows.Controls.Button
    Friend WithEvents ButtonHelpInternalPing As System.Windows.Controls.Button
    Friend WithEvents TextBlockPrimaryDNSNameBypassSancField As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockPrimaryDNSNameConsoleField As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlockSecondaryDNSNameConsoleField As System.Windows.Controls.TextBlock
    Friend WithEvents ButtonHelpTurboMode As System.Windows.Controls.Button
    ''' <summary>
    ''' IsInstanceOfType accepts subclasses, so a CheckBox or RadioButton named
    ''' ToggleButtonTurboMode would also be assigned here, as both derive from ToggleButton.
    ''' </summary>
    Friend WithEvents ToggleButtonTurboMode As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents TextBlockRegionChange As System.Windows.Controls.TextBlock
    Friend WithEvents ToggleButtonRegionChange As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButtonHelpRegionChange As System.Windows.Controls.Button
    Friend WithEvents TextBlockConsole As System.Windows.Controls.TextBlock
    Friend WithEvents ToggleButtonConsole As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents TextBlockStreamMode As System.Windows.Controls.TextBlock
    Friend WithEvents ToggleButtonStreamMode As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButtonHelpStreamerMode As System.Windows.Controls.Button
    Friend WithEvents ButtonProxySettings As System.Windows.Controls.Button
    ''' <summary>
    ''' Like every member above, this stays Nothing until Connect has run, so code that touches it
    ''' must run after InitializeComponent.
    ''' </summary>
    Friend WithEvents ButtonConnect As System.Windows.Controls.Button

    ''' <summary>
    ''' Instance initializers such as the viewTexts dictionary run before this body, so the
    ''' dictionary already exists when InitializeComponent reaches Connect.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads ConnectingWindow.xaml as this control's content and joins the fields to its elements.
    ''' </summary>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        Dim view As Object = System.Windows.Application.LoadComponent(New System.Uri("/GaldeNia;component/ConnectingWindow.xaml", System.UriKind.Relative))
        Me.Content = view
        Me.Connect(0, view)
    End Sub

    ''' <summary>
    ''' Assigns each WithEvents field the element of the view (target) that has its name, which
    ''' attaches the field's Handles clauses, and keeps each TextBlock's first text for
    ''' TextBlockNameToText.
    ''' </summary>
    Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' FindName needs a FrameworkElement, so any other target makes CType throw
        ' InvalidCastException. connectionId is never read, so the 0 that InitializeComponent
        ' passes has no effect on the result.
        Dim view As System.Windows.FrameworkElement = CType(target, System.Windows.FrameworkElement)
        ' Friend WithEvents members are exposed as Friend properties, which reflection reports as
        ' NonPublic. DeclaredOnly keeps out the properties inherited from UserControl, so only
        ' members declared in this class are candidates.
        For Each field As System.Reflection.PropertyInfo In GetType(ConnectingWindow).GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.DeclaredOnly)
            ' FindName searches the namescope of the loaded view. A property with no matching
            ' element name gets Nothing back and is skipped, leaving that member unset.
            Dim element As Object = view.FindName(field.Name)
            ' The type test stops SetValue from throwing when a same-named element has another
            ' type. For example, a ToggleButton named ButtonConnect is skipped, because
            ' ToggleButton derives from ButtonBase, not Button.
            If element IsNot Nothing AndAlso field.PropertyType.IsInstanceOfType(element) Then
                ' Setting through the WithEvents property detaches handlers from any earlier
                ' element and attaches them to this one. Calling Connect again therefore rebinds
                ' members rather than adding duplicate handlers.
                field.SetValue(Me, element)
                If TypeOf element Is System.Windows.Controls.TextBlock Then
                    ' The indexer overwrites an existing key, so if Connect runs more than once,
                    ' each entry holds whatever the TextBlock shows on that later run rather than
                    ' its first text.
                    viewTexts(field.Name) = CType(element, System.Windows.Controls.TextBlock).Text
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Connect is the only writer shown, and keys equal member names. A TextBlock member whose
    ''' element was missing or of the wrong type has no entry here.
    ''' </summary>
    Private viewTexts As New Dictionary(Of String, String)

End Class
