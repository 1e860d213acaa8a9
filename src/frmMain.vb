' Main window of a serial-port product loader. On load it takes its title from the executable
' name, reads command-line options and saved settings, fills the product grids and combo box, and
' then checks the configured serial port. If that port is unavailable, the user either picks
' another port or the load controls are disabled. Both the form's close event and the Exit menu
' close the instructions dialog, ask before interrupting an active load of certain controller
' parts, and save settings. The fields hold the load state: file path and sizes, the retry count,
' cancel and exit flags, and flow-control and acknowledge status.
Option Explicit On

Imports System.IO
Imports System.Threading
Imports System.Timers
Imports System.IO.Ports
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Dim rdrLoadFile As System.IO.StreamReader

    Dim sLoadFilePath As String = ""
    Dim nLoadFileLength As Long = 0
    Dim nLoadedFileSize As Long = 0
    ''' <summary>
    ''' A value of -1 means no product row is selected; both close handlers test for a value above
    ''' -1 before indexing DGV_Products.Rows with it.
    ''' </summary>
    Dim nProductLoadSelectIndex As Integer = -1
    Dim sFirstRecord As String = ""
    Dim bFirstRecord As Boolean = True

    Dim sDataRecord As String = ""

    Dim nSendRetryCount As Integer = 0
    Dim bLoadfailed As Boolean = False
    ''' <summary>
    ''' The close handler sets this flag and bUserExit together, and so does the Exit menu when a
    ''' load is running, so that a running load can see the request to stop.
    ''' </summary>
    Dim bUserCancel As Boolean = False
    Dim bUserExit As Boolean = False

    Dim bXOFF_Active As Boolean = False

    Dim bACK_Received As Boolean = False

    Dim dLoadElapsTime As Date

    ''' <summary>
    ''' This is set when the user declines to choose another port at startup, and it makes both
    ''' close handlers skip the interrupted-load warning.
    ''' </summary>
    Dim bCommPortSelectError As Boolean = False

    Dim bFirmwareUpgradeActive As Boolean = False
    Dim bFirmwareTransferComplete As Boolean = True

    Dim gFullFileDefinitionPath As String = ""

    Dim sLoadFailureReason As String = ""

    Dim bProductsReset As Boolean = False

    Dim nHD18VideoBoard As Integer = 0

    Dim dlgInstructions As frmInstructions = Nothing

    Dim bCustom_DEV_INQ_Mode As Boolean = False

#Region " FPGA Loading Support Declarations and constants "

    Public Const REV_NONE = 0
    Public Const REV_C_BOARD = 1
    Public Const REV_D_BOARD_3P3 = 1
    Public Const REV_D_BOARD_1P8 = 2 'Only need load with Gen D board (firmware location 0x8000)

    Dim sVideoIDRecord As String = "" '  to hold from file(First!SizxxxxBASE:xxxxxxxxLIM:xxxxxxxxCSUM:xxxx)
    Dim nMinimumVideoAddress As Long = 0
    Dim nMaximumVideoAddress As Long = 0
    Dim nVideoDownLoadType As Integer = 0
    Dim nToggleCount As Integer = 0         ' TI response wait on/off flag counter
#End Region

#Region "Alternate download access methods and constants"

    Public bFactorySpeedOverride As Boolean = False   ' do not reset baudrates after code loads   
    Public bFactoryTestMode As Boolean = False        ' Initiates default ModuleName, address and Model Type fields 
    Public bFactorySkipDsPicCheck As Boolean = False  'Don't check for DspPic bootloader eeprom version
    Public bLogDataAll As Boolean = False  ' Normally false; limit what is shown/logged for the Geek.
    Public bLoadVerified As Boolean = False


#End Region

#Region " Control Code Constants "

    ''' <summary>
    ''' These match the standard ASCII control characters: DC1 is 17, DC3 is 19, ACK is 6, NAK is
    ''' 21, SYN is 22 and ESC is 27.
    ''' </summary>
    Public Const XOFF As Integer = 19      '     Transmitter response to unit was not ready for reception
    Public Const XON As Integer = 17       '     In Response to a XOFF  - requests resends
    Public Const ACK As Integer = 6        '     Transmitter received full and acceptable data stream transfer
    Public Const NAK As Integer = 21       '     Camera unable to acknowlege
    Public Const SYN As Integer = 22       '     Check for Transmitter lock status / cancellation
    Public Const DNE As Integer = 255      '     Internal progress complete flag
    Public Const ESC As Integer = 27
    Public Const TIMEOUT As Integer = 7    '     This should never happen

#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Settings are loaded before the products combo box is filled, and the selection is then reset
    ''' to -1, so no product is active until the user picks one.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ModSettings.MyExeName = Application.ExecutablePath
        ' Keeps only the file name after the last directory separator and drops everything from its first
        ' dot, so "C:\Tools\LanneVo.exe" becomes "LanneVo", which is used as the window title.
        ModSettings.MyExeName = ModSettings.MyExeName.Substring(ModSettings.MyExeName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        ModSettings.MyExeName = ModSettings.MyExeName.Substring(0, ModSettings.MyExeName.IndexOf("."))
        Me.Text = ModSettings.MyExeName
        ParseCommandLineArgs()
        lblLoadFileName.Text = System.IO.Directory.GetCurrentDirectory()
        SetupGrid()
        SetupPartNoGrid()
        ModSettings.LoadApplicationInfoSettings()
        LoadProductNumbersComboBox()
        CboProducts.SelectedIndex = -1
        nProductLoadSelectIndex = -1
        SetupToolStripMenuItem.Text = "&Setup " & ModSettings.CommPort
        ' The form is made visible first so the port question appears over the main window.
        ' Answering No leaves the product list enabled but disables the file, start and load-mode
        ' buttons. Answering Yes disables the product list and opens port selection.
        If Not CheckSerial() Then
            Me.Visible = True
            If MsgBox("Requested Communication port " & ModSettings.CommPort & " unavailable. Select alternate port ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Lannevo-Load") <> MsgBoxResult.Yes Then
                CboProducts.Enabled = True
                BtnNewLoadFile.Enabled = False
                BtnStart.Enabled = False
                BtnSetLoadMode.Enabled = False
                bCommPortSelectError = True
                Exit Sub
            End If
            CboProducts.SelectedIndex = -1
            nProductLoadSelectIndex = -1
            CboProducts.Enabled = False
            SS_Status.Items(0).Text = "Reselect available communications port to continue"
            SelectSerialPort()
        End If
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not dlgInstructions Is Nothing Then
            dlgInstructions.Close()
            dlgInstructions.Dispose()
        End If
        ' A load counts as running when the product list is disabled, no port error was recorded
        ' and the start button no longer reads "Start".
        If Not CboProducts.Enabled And Not bCommPortSelectError And BtnStart.Text <> "Start" Then
            If nProductLoadSelectIndex > -1 Then
                ' Only this part number prompts here, while the Exit menu also prompts for
                ' PIC24HJ256GP206A. Declining sets e.Cancel, which keeps the form open.
                If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710" = True Then
                    If MsgBox("WARNING: Interrupting this product load will disable the system and requiring loading at the factory. Continue ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "LanneVo-Cancel") <> MsgBoxResult.Yes Then
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Otherwise settings are saved and both flags are raised, so that a running load loop can
        ' stop.
        ModSettings.SaveApplicationInfoSettings()
        e.Cancel = False
        bUserCancel = True
        bUserExit = True
    End Sub

    ''' <summary>
    ''' Because End stops the process at once, the settings must be saved first.
    ''' </summary>
    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ModSettings.SaveApplicationInfoSettings()
        End
    End Sub

    ''' <summary>
    ''' If a load is running, a confirmed exit only raises the cancel and exit flags and returns,
    ''' leaving the form open. When no load is running, settings are saved and End stops the
    ''' process.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        If Not dlgInstructions Is Nothing Then
            dlgInstructions.Close()
            dlgInstructions.Dispose()
        End If
        If Not CboProducts.Enabled And Not bCommPortSelectError And BtnStart.Text <> "Start" Then
            If nProductLoadSelectIndex > -1 Then
                If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710" = True Or DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A" = True Then
                    If MsgBox("WARNING: Interrupting this product load will disable the system and requiring loading at the factory. Continue ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "LanneVo-Cancel") <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If
                End If
                ' This line is reached either after the user confirms or when the part needs no
                ' warning.
                bUserCancel = True
                bUserExit = True
                Exit Sub
            End If
        Else
            ModSettings.SaveApplicationInfoSettings()
            End
        End If
    End Sub

End Class
