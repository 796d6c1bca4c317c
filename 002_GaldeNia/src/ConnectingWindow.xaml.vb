Imports GaldeNia.IcsManager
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
    ''' Each field is WithEvents, so any Sub whose Handles clause names it is attached when the
    ''' field is assigned and detached when it is replaced. Setting a field to Nothing silently
    ''' drops those handlers.
    ''' </summary>
    Friend WithEvents TextBlockSecondaryDNSNameBoth As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Every type is written with the Global prefix. A namespace inside GaldeNia named System or
    ''' MaterialDesignThemes therefore cannot shadow these types.
    ''' </summary>
    Friend WithEvents TextBlockSecondaryDNSNameBothField As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Fields are Friend, so other classes in this assembly can read or reassign them. Reassigning
    ''' one moves its Handles handlers to the new control.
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

    Friend WithEvents ListBoxRoutingGateWayNicMode1 As Global.System.Windows.Controls.ListBox

    Friend WithEvents ButtonRoutingGateWayNicExitMode1 As Global.System.Windows.Controls.Button

    Friend WithEvents ButtonRoutingGateWayNicSelectMode1 As Global.System.Windows.Controls.Button

    Friend WithEvents GridRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.Grid

    Friend WithEvents TextBlockRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.TextBlock

    Friend WithEvents CardListBoxRoutingGateWayNicMode2GaldeNia As Global.MaterialDesignThemes.Wpf.Card

    Friend WithEvents ListBoxRoutingGateWayNicMode2GaldeNia As Global.System.Windows.Controls.ListBox

End Class
