' Handles the product side of the main form: it builds the product and part-number grids from
' DataTables read from XML, fills the product combo box from the product table, and reacts to each
' selection. Each selection looks up the product's grid row, resizes the form and enables the load
' buttons depending on whether the listed load file exists. SetupMigrateGrid reads a previous
' product list into a separate grid for migration. CheckLoadFile inspects the start of a chosen
' load file against the selected product's Processor cell. SetupGrid must run before any
' selection, because the selection handler and CheckLoadFile both index DGV_Products through
' nProductLoadSelectIndex, and bCommPortSelectError gates every button that is enabled here.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every combo change and first resets all load state, so a product without a usable
    ''' load file leaves Start disabled and the labels blank. It then rebuilds that state from the
    ''' matching grid row. The row index it stores in nProductLoadSelectIndex is the one
    ''' CheckLoadFile reads later.
    ''' </summary>
    Private Sub CboProducts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboProducts.SelectedIndexChanged

        lblLoadFileName.Text = ""      ' Initialize load info labels
        lblDate.Text = ""
        sLoadFilePath = ""
        lblPath.Text = ""
        Me.Text = MyExeName       ' Change page heading to show if error received
        SS_Status.Items.Item(0).Text = "" ' Clear status items
        SS_Status.Items.Item(1).Text = ""
        ' Cleared here so that a length from the previously selected product cannot survive when
        ' the new product has no file on disk.
        nLoadFileLength = 0     ' Clear any previous file length
        PBLoadProgress.Value = 0
        PnlStatus.BackColor = Color.White
        PnlStatus.Refresh()
        BtnNewLoadFile.Enabled = False       ' Disable load action buttons
        BtnStart.Enabled = False
        BtnSetLoadMode.Visible = False
        GroupDescriptionForPartNo = ""
        ' Runs with GroupDescriptionForPartNo already emptied, so it never sees the description
        ' belonging to the previous selection.
        LoadAssociatedProductDescription()

        ' The date label colour follows the factory speed override flag on every selection, not
        ' only when a file is found.
        If bFactorySpeedOverride = False Then 'Reset date backgroup color back to white
            lblDate.BackColor = Color.White
        Else
            lblDate.BackColor = Color.LightCyan
        End If

        ' A result of -1 skips everything below, so both load buttons stay disabled from the reset
        ' above and the layout is left as it was.
        nProductLoadSelectIndex = GetFirmwareLoadRecordIndex(CboProducts.SelectedItem) 'Locate selected product in grid and load

        If nProductLoadSelectIndex <> -1 Then
            If bCommPortSelectError = False Then
                BtnNewLoadFile.Enabled = True    'Check for unable to config comm port error
            End If
            ' An exact, case-sensitive match on the display text, so renaming this product in the
            ' XML list hides the load mode button.
            If CboProducts.SelectedItem = "CeilingVIEW(HD / SD)" Then
                BtnSetLoadMode.Visible = True
                If bCommPortSelectError = False Then
                    BtnSetLoadMode.Enabled = True    'Check for unable to config comm port error
                End If
            End If
            ' Two products get the taller layout with the extra file buttons. lblPath moves down
            ' 30 pixels (190 instead of 160), and the form height grows by the same 30 (324
            ' instead of 294).
            If (CboProducts.SelectedItem = "PowerVIEW HD-22(Video)") Or _
                (CboProducts.SelectedItem = "PowerVIEW HD-30(Video)") Then
                lblPath.Top = 190
                lblLoadFileName.Width = 257
                btnClearLoadFileName.Visible = True
                btnSetLoadFileName.Visible = True
                lblDefinitionFileName.Visible = True
                btnClearDefintionFileName.Visible = True
                btnSetDefintionFileName.Visible = True
                ' The progress bar, status panel and wait panel are stacked from lblPath.Top, so
                ' the same three lines in both branches keep their spacing whichever Top was
                ' chosen.
                PBLoadProgress.Top = lblPath.Top + lblPath.Height + 7
                PnlStatus.Top = PBLoadProgress.Top
                pnlWait.Top = PnlStatus.Top + PnlStatus.Height + 4
                AdvancedToolStripMenuItem.Visible = True
                Me.Height = 324
                ' The wider form is applied only while Advanced is checked; otherwise the width is
                ' left unchanged in this branch, whereas the other branch always resets it to 499.
                If AdvancedToolStripMenuItem.Checked = True Then
                    Me.Width = 735
                End If
            Else
                lblPath.Top = 160
                lblLoadFileName.Width = 357
                btnClearLoadFileName.Visible = False
                btnSetLoadFileName.Visible = False
                lblDefinitionFileName.Visible = False
                btnClearDefintionFileName.Visible = False
                btnSetDefintionFileName.Visible = False
                PBLoadProgress.Top = lblPath.Top + lblPath.Height + 7
                PnlStatus.Top = PBLoadProgress.Top
                pnlWait.Top = PnlStatus.Top + PnlStatus.Height + 4
                AdvancedToolStripMenuItem.Visible = False
                Me.Height = 294
                Me.Width = 499
            End If

            ' Only an open instructions dialog is rebuilt, so it always shows the product
            ' currently selected.
            If bInstructionsActive = True Then
                'Refresh Instructions with newly selected product
                dlgInstructions.SelectedProductName = CboProducts.SelectedItem
                dlgInstructions.RebuildInstructionTable()
                dlgInstructions.Refresh()
            End If

            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value <> "" Then
                sLoadFilePath = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value + "\" + _
                                DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value

                ' If the file is missing, the labels stay blank, nLoadFileLength stays 0 and Start
                ' stays disabled, but New Load File is still enabled below when the port is usable.
                If My.Computer.FileSystem.FileExists(sLoadFilePath) Then
                    nLoadFileLength = FileLen(sLoadFilePath)
                    lblLoadFileName.Text = DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value
                    ' FileDateTime returns the file's last write time, which is shown as text.
                    lblDate.Text = FileDateTime(DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value + "\" + lblLoadFileName.Text)
                    lblPath.Text = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value
                    If bCommPortSelectError = False Then
                        BtnStart.Enabled = True    'Check for unable to config comm port error
                    End If
                End If
            End If
            If bCommPortSelectError = False Then BtnNewLoadFile.Enabled = True 'Check for unable to config comm port error
        End If

    End Sub

    ''' <summary>
    ''' SerialPort raises this event on a worker thread. Each event appends its type name to
    ''' LastErrorResponse without a separator, so a Frame event followed by an RXOver event leaves
    ''' "FrameRXOver" appended.
    ''' </summary>
    Private Sub SerialPortLoad_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPortLoad.ErrorReceived

        Try
            LastErrorResponse = LastErrorResponse + e.EventType.ToString
        Catch ex As Exception
            MsgBox("Line error received. (" & ex.Message, MsgBoxStyle.Critical, "LanneVo-Line error")
        End Try

    End Sub

    ''' <summary>
    ''' The grid gets nine columns bound by DataPropertyName, while the table gets ten columns. The
    ''' table's CameraSystem column has no grid column, so grid cell indexes and table column
    ''' indexes diverge after LoadFile: grid Cells(4) is Processor, but table r(7) is CameraSystem
    ''' while grid column 7 is LoadType.
    ''' </summary>
    Private Sub SetupGrid()
        Dim r As DataRow
        Dim nCount As Integer = 0

        With DGV_Products
            .AllowUserToOrderColumns = False
            .AllowUserToDeleteRows = False
            .AllowUserToAddRows = False
            .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText
            ' With auto-generation off, only the columns added below appear, and their cell
            ' indexes follow the order in which they are added.
            .AutoGenerateColumns = False
            .MultiSelect = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .VirtualMode = True
        End With

        Dim P_Col0 As New DataGridViewTextBoxColumn
        P_Col0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col0.DataPropertyName = "Product"
        P_Col0.HeaderText = "Product"
        P_Col0.Name = "Product"
        P_Col0.ReadOnly = True
        P_Col0.Visible = True

        DGV_Products.Columns.Add(P_Col0)

        Dim P_Col1 As New DataGridViewTextBoxColumn
        P_Col1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col1.DataPropertyName = "LoadFile"
        P_Col1.HeaderText = "LoadFile"
        P_Col1.Name = "LoadFile"
        P_Col1.ReadOnly = True
        P_Col1.Visible = True

        DGV_Products.Columns.Add(P_Col1)

        Dim P_Col2 As New DataGridViewTextBoxColumn
        P_Col2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col2.DataPropertyName = "LoadPath"
        P_Col2.HeaderText = "Load Path"
        P_Col2.Name = "LoadPath"
        P_Col2.ReadOnly = True
        P_Col2.Visible = True

        DGV_Products.Columns.Add(P_Col2)

        Dim P_Col3 As New DataGridViewTextBoxColumn
        P_Col3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col3.DataPropertyName = "BaudRate"
        P_Col3.HeaderText = "Baud Rate"
        P_Col3.Name = "BaudRate"
        P_Col3.ReadOnly = True
        P_Col3.Visible = True

        DGV_Products.Columns.Add(P_Col3)

        Dim P_Col4 As New DataGridViewTextBoxColumn
        P_Col4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col4.DataPropertyName = "Processor"
        P_Col4.HeaderText = "Processor"
        P_Col4.Name = "Processor"
        P_Col4.ReadOnly = True
        P_Col4.Visible = True

        DGV_Products.Columns.Add(P_Col4)

        Dim P_Col5 As New DataGridViewTextBoxColumn
        P_Col5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col5.DataPropertyName = "FileMask"
        P_Col5.HeaderText = "FileMask"
        P_Col5.Name = "FileMask"
        P_Col5.ReadOnly = True
        P_Col5.Visible = True

        DGV_Products.Columns.Add(P_Col5)

        Dim P_Col6 As New DataGridViewTextBoxColumn
        P_Col6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col6.DataPropertyName = "LowMemConvert"
        P_Col6.HeaderText = "LowMemConvert"
        P_Col6.Name = "LowMemConvert"
        P_Col6.ReadOnly = True
        P_Col6.Visible = True

        DGV_Products.Columns.Add(P_Col6)

        Dim P_Col7 As New DataGridViewTextBoxColumn
        P_Col7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col7.DataPropertyName = "LoadType"
        P_Col7.HeaderText = "LoadType"
        P_Col7.Name = "LoadType"
        P_Col7.ReadOnly = True
        P_Col7.Visible = True

        DGV_Products.Columns.Add(P_Col7)

        Dim P_Col8 As New DataGridViewTextBoxColumn
        P_Col8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col8.DataPropertyName = "VerifyMask"
        P_Col8.HeaderText = "VerifyMask"
        P_Col8.Name = "VerifyMask"
        P_Col8.ReadOnly = True
        P_Col8.Visible = True

        DGV_Products.Columns.Add(P_Col8)


        'Load the current production list
        '================================
        dsDataProductTable.TableName = "Products"
        ' The schema is rebuilt before ReadXml, and the order of these Add calls fixes the r(n)
        ' indexes used in the loop below.
        dsDataProductTable.Columns.Clear()
        dsDataProductTable.Columns.Add("Product") 'As System.String
        dsDataProductTable.Columns.Add("LoadFile") 'As System.String
        dsDataProductTable.Columns.Add("LoadPath") 'As System.String
        dsDataProductTable.Columns.Add("BaudRate") 'As System.String
        dsDataProductTable.Columns.Add("Processor") 'As System.String
        dsDataProductTable.Columns.Add("FileMask") 'As System.String
        dsDataProductTable.Columns.Add("LowMemConvert") 'As System.String
        dsDataProductTable.Columns.Add("CameraSystem") 'As System.String
        dsDataProductTable.Columns.Add("LoadType") 'As System.String
        dsDataProductTable.Columns.Add("VerifyMask") 'As System.String
        dsDataProductTable.Rows.Clear()

        Try
            ' A missing XML file falls back to LoadDefaultProductTable. Any exception while
            ' reading ends the whole application through End, so the Exit Sub after it never runs.
            If My.Computer.FileSystem.FileExists(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml") Then
                dsDataProductTable.ReadXml(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")
            Else
                LoadDefaultProductTable(False) 'Load default table
            End If
        Catch ex As Exception
            MsgBox("Unable to Read Product table. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-SetupGrid")
            End 'Terminate application
            Exit Sub
        End Try

        Try
            DGV_Products.Rows.Clear()
            DGV_Products.DataSource = dsDataProductTable
            nCount = 0
            CboProducts.Items.Clear()          ' Clear product load list
            ' r(7) is the CameraSystem column. An empty value is always listed whatever radio
            ' button is set, "Y" is listed only under Camera, "N" only under Control and "2" only
            ' under Audio, and any other value is never listed. Inserting at nCount keeps the
            ' table's row order.
            For Each r In dsDataProductTable.Rows
                If r(7).ToString = "" Then
                    CboProducts.Items.Insert(nCount, r(0).ToString) 'Add product to selection list
                    nCount = nCount + 1
                Else
                    If rbtnCamera.Checked And r(7).ToString = "Y" Then
                        CboProducts.Items.Insert(nCount, r(0).ToString) 'Only display Camera Systems
                        nCount = nCount + 1
                    ElseIf rbtnControl.Checked And r(7).ToString = "N" Then
                        CboProducts.Items.Insert(nCount, r(0).ToString) 'Only display Control Systems
                        nCount = nCount + 1
                    ElseIf rbtnAudio.Checked And r(7).ToString = "2" Then
                        CboProducts.Items.Insert(nCount, r(0).ToString) 'Only display Audio Systems
                        nCount = nCount + 1
                    End If
                End If
            Next r
        Catch ex As Exception
            MsgBox("Product select load failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-SetupGrid")
            End 'Terminate application
            Exit Sub
        End Try

        ' After the combo box is refilled, nothing is selected yet, so the load buttons stay off
        ' until the selection handler enables them.
        BtnNewLoadFile.Enabled = False
        BtnStart.Enabled = False
        lblLoadFileName.Text = ""
        lblDate.Text = ""
    End Sub

    ''' <summary>
    ''' Builds two display columns and a two-column table schema, lets LoadPartNumberTable fill the
    ''' table, and binds the table only afterwards.
    ''' </summary>
    Private Sub SetupPartNoGrid()

        With DGV_PartNumbers
            .AllowUserToOrderColumns = False
            .AllowUserToDeleteRows = False
            .AllowUserToAddRows = False
            .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText
            .AutoGenerateColumns = False
            .MultiSelect = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .VirtualMode = True
        End With

        Dim P_Col1 As New DataGridViewTextBoxColumn
        P_Col1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col1.DataPropertyName = "PartNumber"
        P_Col1.HeaderText = "PartNumber"
        P_Col1.Name = "PartNumber"
        P_Col1.ReadOnly = True
        P_Col1.Visible = True

        DGV_PartNumbers.Columns.Add(P_Col1)

        Dim P_Col2 As New DataGridViewTextBoxColumn
        P_Col2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        P_Col2.DataPropertyName = "ProductDescription"
        P_Col2.HeaderText = "ProductDescription"
        P_Col2.Name = "ProductDescription"
        P_Col2.ReadOnly = True
        P_Col2.Visible = True

        DGV_PartNumbers.Columns.Add(P_Col2)

        'Load the current part number list
        '================================
        dsDataPartNumberTable.TableName = "PartNumbers"
        dsDataPartNumberTable.Columns.Clear()
        dsDataPartNumberTable.Columns.Add("PartNumber") 'As System.String
        dsDataPartNumberTable.Columns.Add("ProductDescription") 'As System.String

        Call LoadPartNumberTable()

        DGV_PartNumbers.DataSource = dsDataPartNumberTable    ' Load part numbers into spreadsheet


    End Sub


    ''' <summary>
    ''' Returns True only when a previous product list was read and bound to DGV_Old_Products. With
    ''' bResetProducts set, the fixed LanneVo_ProductInfoOld.xml in the user directory is used
    ''' instead of asking with a file dialog.
    ''' </summary>
    Private Function SetupMigrateGrid(Optional ByVal bResetProducts = False) As Boolean
        Dim OpenFileDlg As New OpenFileDialog
        Dim sPath As String = ""
        Dim sPath2 As String = ""
        Dim sPath3 As String = ""

        'Load the current production list
        '================================
        sPath = Application.CommonAppDataPath

        ' The rest of the method runs only when the common data path contains a directory separator after
        ' its first character.
        If sPath.LastIndexOf(IO.Path.DirectorySeparatorChar) > 0 And sPath.LastIndexOf(IO.Path.DirectorySeparatorChar) < sPath.Length Then
            ' The first cut keeps the path up to and including its last separator. For C:\Data\A\B
            ' this gives C:\Data\A\ (length 10, last separator at 9).
            sPath2 = sPath.Substring(0, sPath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            If sPath2.LastIndexOf(IO.Path.DirectorySeparatorChar) > 0 And sPath2.LastIndexOf(IO.Path.DirectorySeparatorChar) < sPath2.Length Then
                ' sPath2 already ends with a separator, so this cut returns the same string. For
                ' C:\Data\A\ the last separator is at 9 and Substring(0, 10) is unchanged.
                sPath2 = sPath2.Substring(0, sPath2.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                If bResetProducts = False Then
                    With OpenFileDlg
                        .InitialDirectory = sUserApplicationDirectory
                        .Filter = "Load Files (LanneVo_ProductInfo.xml) | LanneVo_ProductInfo.xml"
                        .CheckFileExists = True
                        .CheckPathExists = True
                        .Title = "Select previous product list to migrate"
                        .CheckPathExists = True
                        .Multiselect = False
                        ' If the dialog is cancelled, FileName stays empty, so the grid-building
                        ' block below is skipped and control falls through to the deletion step.
                        .ShowDialog()
                        sPath3 = .FileName
                        .Dispose()
                    End With
                Else
                    sPath3 = sUserApplicationDirectory & "\LanneVo_ProductInfoOld.xml" 'Set file path for default download table
                End If
                If sPath3 <> "" Then
                    Try

                        'Setup old grid columns
                        With DGV_Old_Products
                            .AllowUserToOrderColumns = False
                            .AllowUserToDeleteRows = False
                            .AllowUserToAddRows = False
                            .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText
                            .AutoGenerateColumns = False
                            .MultiSelect = False
                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                            .VirtualMode = True
                        End With

                        ' These grid columns are added on each call; the eighth is bound to
                        ' CameraSystem.
                        Dim P_Col0 As New DataGridViewTextBoxColumn
                        P_Col0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col0.DataPropertyName = "Product"
                        P_Col0.HeaderText = "Product"
                        P_Col0.Name = "Product"
                        P_Col0.ReadOnly = True
                        P_Col0.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col0)

                        Dim P_Col1 As New DataGridViewTextBoxColumn
                        P_Col1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col1.DataPropertyName = "LoadFile"
                        P_Col1.HeaderText = "LoadFile"
                        P_Col1.Name = "LoadFile"
                        P_Col1.ReadOnly = True
                        P_Col1.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col1)

                        Dim P_Col2 As New DataGridViewTextBoxColumn
                        P_Col2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col2.DataPropertyName = "LoadPath"
                        P_Col2.HeaderText = "Load Path"
                        P_Col2.Name = "LoadPath"
                        P_Col2.ReadOnly = True
                        P_Col2.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col2)

                        Dim P_Col3 As New DataGridViewTextBoxColumn
                        P_Col3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col3.DataPropertyName = "BaudRate"
                        P_Col3.HeaderText = "Baud Rate"
                        P_Col3.Name = "BaudRate"
                        P_Col3.ReadOnly = True
                        P_Col3.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col3)

                        Dim P_Col4 As New DataGridViewTextBoxColumn
                        P_Col4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col4.DataPropertyName = "Processor"
                        P_Col4.HeaderText = "Processor"
                        P_Col4.Name = "Processor"
                        P_Col4.ReadOnly = True
                        P_Col4.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col4)

                        Dim P_Col5 As New DataGridViewTextBoxColumn
                        P_Col5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col5.DataPropertyName = "FileMask"
                        P_Col5.HeaderText = "FileMask"
                        P_Col5.Name = "FileMask"
                        P_Col5.ReadOnly = True
                        P_Col5.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col5)

                        Dim P_Col6 As New DataGridViewTextBoxColumn
                        P_Col6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col6.DataPropertyName = "LowMemConvert"
                        P_Col6.HeaderText = "LowMemConvert"
                        P_Col6.Name = "LowMemConvert"
                        P_Col6.ReadOnly = True
                        P_Col6.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col6)

                        Dim P_Col7 As New DataGridViewTextBoxColumn
                        P_Col7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
                        P_Col7.DataPropertyName = "CameraSystem"
                        P_Col7.HeaderText = "CameraSystem"
                        P_Col7.Name = "CameraSystem"
                        P_Col7.ReadOnly = True
                        P_Col7.Visible = True

                        DGV_Old_Products.Columns.Add(P_Col7)

                        'Load the previous production list
                        '=================================
                        dsDataOldProductTable.TableName = "Products"
                        ' The schema is fixed before ReadXml, as in SetupGrid, but here the eighth
                        ' table column is LoadType.
                        dsDataOldProductTable.Columns.Clear()
                        dsDataOldProductTable.Columns.Add("Product") 'As System.String
                        dsDataOldProductTable.Columns.Add("LoadFile") 'As System.String
                        dsDataOldProductTable.Columns.Add("LoadPath") 'As System.String
                        dsDataOldProductTable.Columns.Add("BaudRate") 'As System.String
                        dsDataOldProductTable.Columns.Add("Processor") 'As System.String
                        dsDataOldProductTable.Columns.Add("FileMask") 'As System.String
                        dsDataOldProductTable.Columns.Add("LowMemConvert") 'As System.String
                        dsDataOldProductTable.Columns.Add("LoadType") 'As System.String
                        dsDataOldProductTable.Rows.Clear()

                        Try
                            ' A failed read returns False at once, which also skips deleting
                            ' LanneVo_ProductInfoOld.xml below.
                            dsDataOldProductTable.ReadXml(sPath3)
                        Catch ex As Exception
                            MsgBox("Unable to Read Old Product table. (" & ex.Message & ") Migrate request cancled", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                            Return (False)
                        End Try

                        Try
                            DGV_Old_Products.Rows.Clear()
                            DGV_Old_Products.DataSource = dsDataOldProductTable

                            ' Success also returns before the deletion. The old-list file is
                            ' therefore deleted only when no file was chosen or when one of the
                            ' outer catch blocks ran.
                            Return (True)
                        Catch ex As Exception
                            MsgBox("Unable to load old Product table. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                        End Try
                    Catch ex As Exception
                        MsgBox("Unable to rebuild old Product table structure. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                    End Try

                End If
            End If

            If My.Computer.FileSystem.FileExists(sUserApplicationDirectory & "\LanneVo_ProductInfoOld.xml") Then
                My.Computer.FileSystem.DeleteFile(sUserApplicationDirectory & "\LanneVo_ProductInfoOld.xml")  'Delete old download table file after migration
            End If
        End If

        Return (False)

    End Function


    ''' <summary>
    ''' Returns True when the file's opening lines suit the product row at nProductLoadSelectIndex,
    ''' judged by its Processor cell (Cells(4)). A missing file returns False with only the status
    ''' text cleared, and any exception shows a message and returns False.
    ''' </summary>
    Private Function CheckLoadFile(ByVal strLoadFilePath As String) As Boolean
        Dim strLine As String = ""
        Dim nLineCount As Integer = 0
        Dim bVideoIDFound As Boolean = False    'EV-9595; PowerVIEW Update HD-Adv

        SS_Status.Items.Item(0).Text = ""  'Clear status information

        If File.Exists(strLoadFilePath) Then
            Try
                ' Check to insure load file has correct structure before completing string loading process
                If strLoadFilePath.ToLower.LastIndexOf(".bin") > 0 Or strLoadFilePath.ToLower.LastIndexOf(".ldr") > 0 Then
                    Return (True) 'File check bypassed for .bin files (Updating Video ID for PowerView Advanced)
                Else
                    If (DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") = True) Or (DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("GP_MH322") = True) Then
                        Try 'EV-9595; PowerVIEW Update HD-Adv
                            ' An open failure returns False without setting any status text.
                            rdrLoadFile = File.OpenText(strLoadFilePath)
                        Catch
                            Return (False)
                        End Try

                        While Not (rdrLoadFile.EndOfStream)    'Get PowerVIEW Advanced Firmware Version from load file (Video ID info)
                            strLine = rdrLoadFile.ReadLine 'EV-9595; PowerVIEW Update HD-Adv
                            nLineCount = nLineCount + 1
                            If strLine.StartsWith("S") Then
                                sVideoIDRecord = strLine
                                bVideoIDFound = True
                                Exit While
                            End If
                            If nLineCount > 10 Then
                                bVideoIDFound = False
                                Exit While
                            End If
                        End While

                        ' The reader is closed on both outcomes before the result is returned.
                        If Not (rdrLoadFile Is Nothing) Then rdrLoadFile.Close()    'Close open Video ID load file EV-9595

                        If bVideoIDFound = True Then
                            Return (True) 'File check bypassed for Video ID file type (S1) "Updating Video ID for PowerView Advanced"
                        Else
                            Return (False)
                        End If
                    Else

                        ' For other processors the first line decides whether the file is a serial
                        ' load file. An empty file makes ReadLine return Nothing, and because Or
                        ' evaluates every operand the StartsWith calls then throw, so control
                        ' reaches the catch below with a message box and False.
                        rdrLoadFile = File.OpenText(strLoadFilePath)
                        strLine = rdrLoadFile.ReadLine ' Save first record in file for file test below

                        ' Factory test mode accepts any first line. Otherwise the line must be
                        ' either of the two Serial_Load markers or must start with S, W or ":".
                        If strLine = ";Serial_Load" Or strLine = "; Serial_Load" Or bFactoryTestMode = True Or strLine.StartsWith("S") Or strLine.StartsWith("W") Or strLine.StartsWith(":") Then
                            'Check for valid serial load file
                            'EV-9595; PowerVIEW Update HD-Adv
                            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") = False And DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("CC8531") = False Then
                                'Not PowerVIEW Advanced, check for loadfile ID
                                While Not (rdrLoadFile.Peek = -1)                        ' Check for correct processor in load file
                                    ' The first line was consumed before this loop, so only the
                                    ' lines after it are searched for the processor name.
                                    strLine = rdrLoadFile.ReadLine.ToUpper
                                    ' This is a case-insensitive suffix match. For example, a
                                    ' Processor of abc matches a line ending in " ABC".
                                    If strLine.EndsWith(DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value.ToString.ToUpper) Then
                                        rdrLoadFile.Close()
                                        Return (True)
                                    End If
                                End While
                                ' Reached only after every remaining line failed to match; the
                                ' reader is then closed below and False is returned.
                                SS_Status.Items.Item(0).Text = "Select Load Failed. No Processor match."
                            Else
                                ' Products whose Processor contains FPGA were already handled
                                ' above, so in practice this branch serves CC8531 ones, keeping
                                ' the first line as sVideoIDRecord.
                                sVideoIDRecord = strLine
                                rdrLoadFile.Close()
                                Return (True)
                            End If
                        Else
                            SS_Status.Items.Item(0).Text = "Select Load Failed. Not serial load File."
                        End If
                        rdrLoadFile.Close()

                    End If

                End If

            Catch ex As Exception
                ' The reader is closed only when it has been assigned, and the method then falls
                ' through to return False.
                MsgBox("Check Load file failed. Error: " + ex.Message, MsgBoxStyle.Critical, "LanneVo-CheckLoadFile")
                If Not (rdrLoadFile Is Nothing) Then rdrLoadFile.Close()
            End Try
        End If

        ' Reached for a missing file, a rejected first line, a failed processor match, or after an
        ' exception.
        Return (False)

    End Function

End Class
