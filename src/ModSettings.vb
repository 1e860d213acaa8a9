''' <summary>
''' Settings, tables and shared state of the loader: the port, the user folder, the product, part
''' number and serial command tables with their built-in rows, and the last device replies.
''' </summary>
Module ModSettings

    ''' <summary>
    ''' Prefix of the main window title while an FPGA load runs, followed by text such as " 25%
    ''' Complete".
    ''' </summary>
    Public MyExeName As String = ""
    ''' <summary>
    ''' Default port; LoadApplicationInfoSettings replaces it only with a non-empty saved value, and
    ''' SaveApplicationInfoSettings writes it back.
    ''' </summary>
    Public CommPort As String = "COM1"
    ''' <summary>
    ''' WriteFPGA_Block clears it before each block, and CheckFlowControl then adds each received
    ''' byte as a character or hex value followed by a space.
    ''' </summary>
    Public LastSerialResponse As String = ""
    Public LastErrorResponse As String = ""
    ''' <summary>
    ''' Set upper-cased when a part number is chosen; LoadAssociatedProductDescription fills it only
    ''' while it is empty.
    ''' </summary>
    Public GroupDescriptionForPartNo As String = ""
    ''' <summary>
    ''' Per-user roaming application data folder; every XML file this module reads or writes is kept
    ''' here.
    ''' </summary>
    Public sUserApplicationDirectory As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "LanneVo")

    Public bInstructionsActive As Boolean = False
    ''' <summary>
    ''' Set by LoadSerialCommandTable and cleared once SaveSerialCommandTable has written, so an
    ''' unchanged table is not rewritten.
    ''' </summary>
    Public bSerialCommandTableChanged As Boolean = False

    Public TiLoadSize As Long = 0
    Public TiLoadFile() As Byte
    Public TiLoadChecksum As Long = 0

    ''' <summary>
    ''' LoadDefaultProductTable fills each row with ten values; frmMain reads column 0 as the
    ''' product name and column 7 as the Y, N or 2 code that picks the Camera, Control or Audio
    ''' list.
    ''' </summary>
    Public dsDataProductTable As New DataTable
    Public dsDataOldProductTable As New DataTable
    ''' <summary>
    ''' Two columns, part number then product group, in the order
    ''' CboPartNumbers_SelectedIndexChanged reads them.
    ''' </summary>
    Public dsDataPartNumberTable As New DataTable
    Public dsDataSerialCommandsTable As New DataTable
    Public dsDataSerialCommandsOldTable As New DataTable

    ' Product|BaudRate|Processor|CameraSystem, in the order of the load instructions
    Private ReadOnly DefaultProducts() As String = {
        "AutoPresenter|19200|DSPIC33FJ256GP710|N",
        "AutoTrak HD-18(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "AutoTrak HD-18(Motor)|19200|PIC18F67K22|Y",
        "AutoTrak HD-18(Video)|57600|FPGA|Y",
        "AutoTrak 2.0 Belt Pack(Internal Control)|19200|DSPIC33FJ256GP710|2",
        "AutoTrak 2.0 Belt Pack(Audio)|9600|CC8531|2",
        "AutoTrak 2.0 Wireless Receiver(Internal Control)|9600|DSPIC33FJ256GP710|2",
        "AutoTrak 2.0 Wireless Receiver(Audio)|9600|CC8531|2",
        "AutoTrak HD-20(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "AutoTrak HD-20(Motor)|19200|PIC18F67K22|Y",
        "AV Bridge(FT Panel)|19200|DSPIC33FJ256GP710|N",
        "AV Bridge(Video)|9600|FPGA_V|N",
        "CeilingVIEW(HD / SD)|19200|PIC24HJ256GP206A|Y",
        "ControlVIEW HD HideAway|19200|DSPIC33FJ256GP710|N",
        "CeilingVIEW HD-18 DocCam(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "CeilingVIEW HD-18 DocCam(Video)|57600|FPGA|Y",
        "ClearVIEW HD-18(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ClearVIEW HD-18(Motor)|19200|PIC18F67K22|Y",
        "ClearVIEW HD-18(Video)|57600|FPGA|Y",
        "ClearVIEW HD-19(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ClearVIEW HD-19(Motor)|19200|PIC18F67K22|Y",
        "ClearVIEW HD-19(Video)|57600|FPGA_V2|Y",
        "ClearVIEW HD-USB(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ClearVIEW HD-USB(Motor)|19200|PIC18F67K22|Y",
        "ClearVIEW HD-USB(Video)|57600|FPGA_V2|Y",
        "ClearVIEW HD-20SE(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ClearVIEW HD-20SE(Motor)|19200|PIC18F67K22|Y",
        "ClearVIEW HD-20(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ClearVIEW HD-20(Motor)|19200|PIC18F67K22|Y",
        "PowerVIEW HD-22(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "PowerVIEW HD-22(Motor)|19200|PIC18F67K22|Y",
        "PowerVIEW HD-22(Video)|38400|GP_MH322|Y",
        "PowerVIEW HD-30(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "PowerVIEW HD-30(Motor)|19200|PIC18F67K22|Y",
        "PowerVIEW HD-30(Video)|38400|GP_MH322|Y",
        "ControlVIEW XHD|19200|DSPIC33FJ256GP710|N",
        "EasyMic Ceiling MicPOD|38400|TMS320C5535|2",
        "CeilingMIC|38400|TMS320C5535|2",
        "PRO MIC I/O(Audio)|38400|TMS320C5535|2",
        "PRO MIC I/O(Control/Interface)|9600|DSPIC33FJ256GP710|2",
        "EasyMic Table MicPOD|38400|TMS320C5535|2",
        "TableMIC|38400|TMS320C5535|2",
        "EasyTalk Wireless Belt Pack(Control)|19200|DSPIC33FJ256GP710|2",
        "EasyTalk Wireless Belt Pack(Audio)|9600|CC8531|2",
        "EasyTalk Wireless Receiver(Control)|9600|DSPIC33FJ256GP710|2",
        "EasyTalk Wireless Receiver(Audio)|9600|CC8531|2",
        "Hot-Shot|19200|DSPIC33FJ256GP710|D",
        "EasyUSB Mixer/Amp|38400|ADSP-21479|2",
        "EasyUSB AudioBRIDGE|38400|ADSP-21489|2",
        "ProductionVIEW|19200|DSPIC33FJ256GP710|D",
        "ProductionVIEW FX|19200|DSPIC33FJ256GP710|D",
        "ProductionVIEW SJ|19200|DSPIC33FJ256GP710|D",
        "ProductionVIEW HD |19200|DSPIC33FJ256GP710|N",
        "ProductionVIEW HD-MV(Control)|19200|DSPIC33FJ256GP710|N",
        "ProductionVIEW HD-MV(Video)|9600|FPGA_V|N",
        "ProductionVIEW HD-SDI  |19200|DSPIC33FJ256GP710|N",
        "ProductionVIEW HD-SDI MV(Control)|19200|DSPIC33FJ256GP710|N",
        "ProductionVIEW HD-SDI MV(Video)|9600|FPGA_V|N",
        "ProductionVIEW HD-SDI MV(INTRLC)|9600|FPGA_V|N",
        "ProductionVIEW PCC|19200|DSPIC33FJ256GP710|N",
        "Quick-Connect CCU (OEM Cameras)|19200|DSPIC33FJ256GP710|N",
        "Quick-Connect CCU CAT-5(Control)|19200|DSPIC33FJ256GP710|N",
        "Quick Connect CCU WL(Control)|19200|DSPIC33FJ256GP710|N",
        "Quick-Connect CCU CAT-5(Video)|57600|FPGA_V3|N",
        "Quick-Connect CCU CAT-5(Video'A')|57600|FPGA_V3|N",
        "Quick Connect CCU FB(Control)|19200|DSPIC33FJ256GP710|N",
        "Quick Connect CCU FB(Video)|57600|FPGA_V4|N",
        "Reveal HD-18(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "REVEAL HD-18(Motor)|19200|PIC18F67K22|Y",
        "REVEAL HD-18(Video)|57600|FPGA|Y",
        "TrackVIEW|19200|DSPIC33FJ256GP710|N",
        "UXHD CrossPoint(Control)|19200|DSPIC33FJ256GP710|N",
        "UXHD CrossPoint(Video)|9600|FPGA_V1|N",
        "Wallview Hideaway|9600|DSPIC33FJ256GP710|N",
        "Quick-Connect DVI/HDMI SR Interface|19200|DSPIC33FJ256GP710|N",
        "WEBBi(Front Panel/Display)|19200|DSPIC33FJ256GP710|N",
        "ZoomSHOT(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ZoomSHOT_20(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "ZoomSHOT_30(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "WideSHOT(Camera/Control)|19200|PIC24HJ256GP206A|Y",
        "WideSHOT SE(Camera/Control)|19200|PIC24HJ256GP206A|Y"
    }

    ' Description|Command, commands the loader itself sends
    Private ReadOnly DefaultSerialCommands() As String = {
        "Sony Version Inquiry|81090002FF",
        "Version Inquiry|89090002FF",
        "Serial Load Query|89090800FF",
        "Set Serial Load Mode|8901080002FF",
        "Pixel Correction Start|8101080402FF",
        "Pixel Correction Save|810108020DFF"
    }

    ''' <summary>
    ''' Module constructor, run once before any member is first used, so later WriteXml calls find
    ''' the folder; CreateDirectory does nothing when the folder already exists.
    ''' </summary>
    Sub New()
        IO.Directory.CreateDirectory(sUserApplicationDirectory)
    End Sub

    Public Sub LoadApplicationInfoSettings()
        ' Same table name and column as on save, so ReadXml matches the saved elements to this
        ' table.
        Dim dtSettings As DataTable = NewSettingsTable()
        If IO.File.Exists(sUserApplicationDirectory & "\LanneVo_ApplicationInfo.xml") Then
            dtSettings.ReadXml(sUserApplicationDirectory & "\LanneVo_ApplicationInfo.xml")
            ' Only the first row counts; no rows or an empty value keeps the current port, COM1 by
            ' default.
            If dtSettings.Rows.Count > 0 AndAlso dtSettings.Rows(0)("CommPort").ToString <> "" Then
                CommPort = dtSettings.Rows(0)("CommPort").ToString
            End If
        End If
    End Sub

    Public Sub SaveApplicationInfoSettings()
        Dim dtSettings As DataTable = NewSettingsTable()
        ' One row holding the current port; WriteXml replaces any earlier file.
        dtSettings.Rows.Add(CommPort)
        dtSettings.WriteXml(sUserApplicationDirectory & "\LanneVo_ApplicationInfo.xml")
    End Sub

    Private Function NewSettingsTable() As DataTable
        Dim dtSettings As New DataTable("ApplicationInfo")
        dtSettings.Columns.Add("CommPort")
        Return dtSettings
    End Function

    ''' <summary>
    ''' Rebuilds the product table from the built-in rows and saves it. A table saved before is
    ''' kept as LanneVo_ProductInfoOld.xml and its load files and paths are carried over.
    ''' </summary>
    Public Sub LoadDefaultProductTable(ByVal bHideDisplay As Boolean)
        Dim sOldTable As String = sUserApplicationDirectory & "\LanneVo_ProductInfoOld.xml"
        Dim bMigrate As Boolean = IO.File.Exists(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")

        ' The saved table is copied aside before it is overwritten below; True replaces a copy
        ' left by an earlier rebuild.
        If bMigrate Then
            IO.File.Copy(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml", sOldTable, True)
        End If
        ' Only rows are removed; the columns stay as already defined on the table.
        dsDataProductTable.Rows.Clear()
        For Each sProduct As String In DefaultProducts
            ' Split keeps spaces, so names such as "ProductionVIEW HD " keep their trailing space.
            ' Example: "Hot-Shot|19200|DSPIC33FJ256GP710|D" puts Hot-Shot in column 0, 19200 in
            ' column 3, the processor in column 4 and D in column 7.
            Dim sField() As String = sProduct.Split("|"c)
            dsDataProductTable.Rows.Add(sField(0), "", "", sField(1), sField(2), "", "", sField(3), "", "")
        Next
        dsDataProductTable.WriteXml(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")
        ' Migration runs after the new table is written and reads the copy made above, so the
        ' saved load files and paths can be carried into the rebuilt rows.
        If bMigrate Then
            frmMain.MigrateProducts(sOldTable, bHideDisplay)
        End If
    End Sub

    ''' <summary>
    ''' One row per product group (the product name up to its first "("), each with the next part
    ''' number of the part number list.
    ''' </summary>
    Public Sub LoadPartNumberTable()
        Dim sGroups As New List(Of String)
        For Each sProduct As String In DefaultProducts
            ' The group is the name up to the first "(", or the whole name when there is none.
            ' Example: "ClearVIEW HD-18(Motor)" gives "ClearVIEW HD-18", while "ControlVIEW XHD"
            ' stays whole. The first appearance sets the order.
            Dim sGroup As String = sProduct.Split("|"c)(0).Split("("c)(0)
            If Not sGroups.Contains(sGroup) Then sGroups.Add(sGroup)
        Next
        dsDataPartNumberTable.Rows.Clear()
        ' Part numbers and groups are paired by position, the Nth combo item with the Nth group,
        ' reading the combo as it is at call time. Example: 30 items and 40 groups make 30 rows,
        ' and the last 10 groups get none.
        For nIndex As Integer = 0 To Math.Min(sGroups.Count, frmMain.CboPartNumbers.Items.Count) - 1
            dsDataPartNumberTable.Rows.Add(frmMain.CboPartNumbers.Items(nIndex).ToString, sGroups(nIndex))
        Next
    End Sub

    Public Sub LoadSerialCommandTable(ByVal oTable As DataTable)
        ' Rows are appended to whatever the table already holds; nothing is cleared first.
        BuildDefaultSerialCommandTable(oTable)
        bSerialCommandTableChanged = True
    End Sub

    Public Sub BuildDefaultSerialCommandTable(ByVal oTable As DataTable)
        For Each sCommand As String In DefaultSerialCommands
            ' Each entry splits into two values, description then hex command, which fill the
            ' first two columns in order.
            oTable.Rows.Add(sCommand.Split("|"c))
        Next
    End Sub

    Public Sub SaveSerialCommandTable()
        If bSerialCommandTableChanged Then
            ' Always writes dsDataSerialCommandsTable, whichever table LoadSerialCommandTable was
            ' given.
            dsDataSerialCommandsTable.WriteXml(sUserApplicationDirectory & "\LanneVo_SerialCommands.xml")
            bSerialCommandTableChanged = False
        End If
    End Sub

End Module
