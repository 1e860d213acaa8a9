''' <summary>
''' This dialog shows the load steps and serial baud rate for the one product named by
''' SelectedProductName. The instruction table is read from LanneVo_Instructions.xml in the user
''' application directory, or built from the defaults and written there.
''' ModSettings.bInstructionsActive is cleared whenever the form closes.
''' </summary>
Public Class frmInstructions

    ' Private member variables
    Private sSelectedProductName As String = ""
    ''' <summary>
    ''' Backing table for the grid, shared across the form. SetupGrid names it, defines its three
    ''' string columns, then fills it from the XML file or hands it to
    ''' LoadProductLoadInstructionsTable for the defaults. The load and rebuild scans read it back
    ''' through the grid rows. It is public, so code holding the form can read it. It lives as long
    ''' as the form instance and is reused, not replaced, on a rebuild.
    ''' </summary>
    Public dsDataInstructionsTable As New DataTable

    '
    ' Property from set select product
    '
    Public WriteOnly Property SelectedProductName() As String
        Set(ByVal Value As String)
            ' The setter only stores the name and redraws nothing. The Load handler reads it once.
            ' If the name changes later, RebuildInstructionTable must be called so the label,
            ' text, baud rate and part numbers follow. The case is kept as given, because every
            ' comparison upper-cases both sides, so a name differing only in case still matches.
            sSelectedProductName = Value
        End Set
    End Property

    '---------------------------------------------------------------------------------------
    ' procedure : Cancel_Button_Click
    ' Date      : 11/20/2009
    ' Purpose   : close the instructions dialog
    '---------------------------------------------------------------------------------------
    '
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' Setting DialogResult ends a form shown with ShowDialog, and Close also ends a modeless
        ' instance. Either way FormClosing runs next and clears the module-wide active flag.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close() 'Close Dialog

    End Sub

    '---------------------------------------------------------------------------------------
    ' procedure : frmInstructions_Load
    ' Date      : 11/20/2009
    ' Purpose   : form load event
    '---------------------------------------------------------------------------------------
    '
    Private Sub frmInstructions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label shows the stored name exactly as given. With no name set it shows the prefix
        ' alone, and the instruction and part-number boxes keep their fallback and empty states.
        lblProduct.Text = "Load instructions for " & sSelectedProductName

        ' The fallback text and the blank baud are set before the grid is built. They remain if
        ' the scan below finds no row whose product matches, or finds one whose instruction text
        ' is empty.
        txtUserInstructions.Text = "Not available at this time"
        ' Status item 0 holds the serial settings. It is blanked here and filled only on a match;
        ' for example, a row whose baud is 19200 gives 19200,8,N,1.
        SS_Status.Items.Item(0).Text = "" 'baud rate

        ' This must run before the scan, because the grid has no rows until SetupGrid binds the
        ' table and fills it from the file or from the defaults.
        SetupGrid() ' setup the used data grid

        ' set focus on selected product
        If DGV_Instructions.Rows.Count > 0 Then
            ' This scrolls the grid back to its first row. It changes only what is on screen;
            ' nothing below moves the selection to the matching product.
            DGV_Instructions.FirstDisplayedScrollingRowIndex = 0


            ' Every row is visited and the loop has no early exit. If two rows match the same
            ' name, the later row's text and baud rate are what remain. The whole Product cell is
            ' compared with the selected name after both are upper-cased, so leading or trailing
            ' spaces must agree exactly. A name without its parenthesised suffix therefore finds
            ' no row.
            For Each ThisRow As DataGridViewRow In DGV_Instructions.Rows

                ' look for selected product name
                If (ThisRow.Cells(0).Value.ToString.ToUpper = sSelectedProductName.ToUpper) Then
                    ' found it, display instructions
                    If ThisRow.Cells(1).Value IsNot Nothing AndAlso _
                       ThisRow.Cells(1).Value.ToString.Length > 0 Then
                        ' The cell value is an Object and becomes text on assignment. The baud is
                        ' written only inside this branch, so a matched row with empty instruction
                        ' text leaves both the fallback text and a blank baud.
                        txtUserInstructions.Text = ThisRow.Cells(1).Value
                        '       Selected product found, fill in baudrate
                        SS_Status.Items.Item(0).Text = ThisRow.Cells(2).Value.ToString & ",8,N,1" 'baud rate
                    End If

                End If
            Next

        End If

        ' This runs after the instruction lookup but does not depend on it. It reads the selected
        ' name and the module's part-number table directly, so part numbers appear even when no
        ' instruction row matched.
        LoadAssociatedPartNumbers() ' contruct and load associated part numbers of this product

    End Sub

    '---------------------------------------------------------------------------------------
    ' procedure : SetupGrid
    ' Date      : 09/20/2011
    ' Purpose   : setup grid header and dataset
    '---------------------------------------------------------------------------------------
    '
    Private Sub SetupGrid()

        ' 
        ' Setup Dgrid
        With DGV_Instructions
            ' Columns keep their defined order. Both match loops read cells by index 0, 1 and 2,
            ' so Product, Instruction and Baud Rate must stay in those positions.
            .AllowUserToOrderColumns = False
            .AllowUserToDeleteRows = False
            ' With no blank new-row placeholder shown, every row the match loops visit is bound to
            ' a table row and carries values in its cells.
            .AllowUserToAddRows = False    ' protect cell wipe
            .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText
            ' Only the three columns built below appear. The table's columns bind to them through
            ' DataPropertyName rather than creating their own grid columns.
            .AutoGenerateColumns = False
            ' Single, full-row selection means a click highlights one whole product row. The scans
            ' ignore the selection and match by name instead.
            .MultiSelect = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .VirtualMode = True
            ' The columns are defined anew on each call, so a rebuild does not add a second set.
            .Columns.Clear()

            ' Setup One
            Dim column As New DataGridViewTextBoxColumn()
            ' Each column sizes to the content of the rows currently displayed, so widths can
            ' change as the user scrolls through rows of different lengths.
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            ' This must equal the table column name added further down. Binding is by that name,
            ' and the scans read this column as Cells(0).
            column.DataPropertyName = "Product"
            ' The header text is only the caption. Binding and the name used by code both use the
            ' unspaced names.
            column.HeaderText = "Product"
            column.Name = "Product"
            ' Read-only cells keep user edits out of the table. What the scans read, and what
            ' WriteXml saves, is only the default list or the file contents.
            column.ReadOnly = True
            column.Visible = True
            DGV_Instructions.Columns.Add(column)

            ' Setup Two
            column = New DataGridViewTextBoxColumn()
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            ' This binds to the Instruction table column, which the scans read as Cells(1) and
            ' copy into the instruction box.
            column.DataPropertyName = "Instruction"
            column.HeaderText = "Instruction"
            column.Name = "Instruction"
            column.ReadOnly = True
            column.Visible = True
            DGV_Instructions.Columns.Add(column)

            ' Setup Three
            column = New DataGridViewTextBoxColumn()
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            ' This binds to the BaudRate column, read as Cells(2), whose text the scans extend
            ' with ,8,N,1 for the status strip.
            column.DataPropertyName = "BaudRate"
            ' The caption contains a space, while the Name and DataPropertyName stay unspaced to
            ' match the table column.
            column.HeaderText = "Baud Rate"
            column.Name = "BaudRate"
            column.ReadOnly = True
            column.Visible = True
            DGV_Instructions.Columns.Add(column)

            '
            ' setup the product table
            '
            dsDataInstructionsTable.TableName = "Instructions"
            ' Clearing and re-adding keeps exactly three columns when SetupGrid runs again during
            ' a rebuild. Add with only a name creates String columns, so the baud is held as text
            ' such as 19200 or 9600/19200.
            dsDataInstructionsTable.Columns.Clear()
            dsDataInstructionsTable.Columns.Add("Product")
            dsDataInstructionsTable.Columns.Add("Instruction")
            dsDataInstructionsTable.Columns.Add("BaudRate")

            ' Once bound, the grid mirrors the table. Later Rows.Clear, Rows.Add and ReadXml calls
            ' on the table show up in the grid without rebinding.
            DGV_Instructions.DataSource = dsDataInstructionsTable
        End With


        'check to see if the instructions file exists
        'otherwise load up default data
        If Not FileIO.FileSystem.FileExists(ModSettings.sUserApplicationDirectory & "\LanneVo_Instructions.xml") Then
            ' This branch runs on first use, or when the file has been removed. The built-in list
            ' fills the table and is written out, so later opens read the file instead of the
            ' defaults.
            LoadProductLoadInstructionsTable()
        Else
            'table file exists, clear the screen and read in data
            dsDataInstructionsTable.Clear()
            ' ReadXml loads rows into this table by its Instructions name and its three defined
            ' columns. That is why the name and columns are set up above before the read.
            Try
                dsDataInstructionsTable.ReadXml(ModSettings.sUserApplicationDirectory & "\LanneVo_Instructions.xml")
            Catch ex As Exception
                ' A failed read is reported but not rethrown. The form still opens with whatever
                ' rows were loaded, and the scans then leave the fallback text for a product that
                ' is absent.
                MsgBox("Read Product Instructions Error" & ex.Message, MsgBoxStyle.Critical, "LanneVo-SetupGrid")
            End Try

        End If

    End Sub

    '---------------------------------------------------------------------------------------
    ' procedure : LoadProductLoadInstructionsTable
    ' Date      : 09/20/2011
    ' Purpose   : Load the default product load instructions into the table
    '           : and write them to the instructions file
    '---------------------------------------------------------------------------------------
    '
    Private Sub LoadProductLoadInstructionsTable()

        ' This works only on the shared table, so SetupGrid must already have named it and created
        ' its three columns. Each Add passes values in Product, Instruction, BaudRate order.
        With dsDataInstructionsTable
            ' Clearing first means the table ends up holding only the defaults below, whether it
            ' was empty on first use or filled by ReadXml during a rebuild. This is what lets a
            ' rebuild replace the file's contents.
            .Rows.Clear()   'clear just in case

            '
            ' Load up the master product load instruction list
            '
            '
            .Rows.Add("AutoPresenter", " 1) Power Up the AutoPresenter System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress the Menu Select and Menu Down buttons while inserting the Power connector.
 5) Continue the procedure until the Master Power button is illuminated.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify same COM port as the communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")
            ' The instruction text is a multi-line string literal, so its line breaks stay in the
            ' table, are written to the XML, and appear step by step in the instruction box.
            ' Quotes inside the text are single quotes, because a double quote would end the
            ' literal.
            .Rows.Add("AutoTrak HD-18(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' This row shares the base name of the row above and differs only in the parenthesised
            ' suffix. LoadAssociatedPartNumbers drops the suffix, so both rows list the same part
            ' numbers; only their instruction text and baud differ.
            .Rows.Add("AutoTrak HD-18(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' Baud 57600 here, unlike the 19200 of its siblings, so choosing this key shows
            ' 57600,8,N,1 in the status strip.
            .Rows.Add("AutoTrak HD-18(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select '0'(720P/59.94) on the rotary switch, located at the rear of the camera.
2) Power Up AutoTrak HD-18 Camera System. 
3) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "57600")
            ' The suffix is part of the key for the instruction lookup, which compares whole
            ' names. Only the part-number lookup removes it.
            .Rows.Add("AutoTrak 2.0 Belt Pack(Internal Control)", "Additional Supplies: USB micro-B to USB Type 'A'
NOTE: The provided USB driver must be loaded for communication.
1) Open Battery compartment and Press 'sw3'.
2) while holding 'sw3' down, cycle the power off, then on.
3) Connect the Micro-B to the beltpack port located on the unit's side to the computer used to load device.
NOTE: The USB driver must be loaded on your PC to identify the bootload
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, then click start.", "19200")
            ' The value 9600/19200 is stored as plain text. The status strip shows it verbatim as
            ' 9600/19200,8,N,1, and nothing in this form splits or parses it.
            .Rows.Add("AutoTrak 2.0 Belt Pack(Audio)", "Additional Supplies: USB micro-B to USB Type 'A'
NOTE: The provided USB driver must be loaded for communication.
1) Connect the Micro-B to the beltpack port located on the unit's side to the computer used to load device.
NOTE: The USB driver must be loaded on your PC to identify the bootload.
2) Set Dip3 of SW4 Up (to battery) sets Radio On.
3) Power Up the Autotrak Beltpack.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, then click start.", "9600/19200")
            ' Rows appear in the grid in the order they are added here, since the grid mirrors the
            ' bound table. Placing a row elsewhere in this list changes only where it shows.
            .Rows.Add("AutoTrak 2.0 Wireless Receiver(Internal Control)", "1) Power Up Autotrak Audio Receiver.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power from the system.
4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the Power LED is lighted.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start.
9) Wait for Serial Load to complete.", "9600/19200")
            ' Lines starting with NOTE are just text inside the instruction string. No code reads
            ' or acts on them.
            .Rows.Add("AutoTrak 2.0 Wireless Receiver(Audio)", "1) Power Up Autotrak Audio Receiver.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Ensure Dip 5 Down (serial at 9600).
4) Ensure Dip 4 Up (Radio On).
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, select Start.
8) Wait for Serial Load to complete.", "9600/19200")

            '
            '   NEW Added 
            '
            .Rows.Add("AutoTrak HD-20(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 4 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note:(New Bootloader) the Tally LED will light and Power LED will not light)
(Note:(Old Bootloader) the Tally and Power LEDs will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' Each row is independent. Editing one string changes only that product's display and,
            ' after the next write, only its entry in the file.
            .Rows.Add("AutoTrak HD-20(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 4 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note:(New Bootloader) the Tally and Power LEDs will light)
(Note:(Old Bootloader) the Tally LED will not light and Power LEDs will light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")

            ' Steps 1 to 9 begin with a space so their text lines up with step 10. The spaces are
            ' part of the stored string and appear in the instruction box.
            .Rows.Add("AV Bridge(FT Panel)", " 1) Power Up the AV Bridge System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Remove power from the system.
 4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the LCD display blinks On then off.
 5) Unit will start blinking all front panel LEDS.
 6) Connect the serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.", "19200")
            ' A single rate of 9600, which the status strip shows as 9600,8,N,1.
            .Rows.Add("AV Bridge(Video)", "1) Power Up AV Bridge System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Depress the recessed button next to power plug (4 second minimum)
4) Connect Serial cable from the Control Port to your computer.
5) Start the LanneVo.
6) Select the Setup Menu, verify same COM port as communication test.
7) Select the product, then click start.
8) Wait for Serial Load to complete. Cycle power after firmware load is complete.", "9600")

            ' This form only displays the text. None of the steps in any row is carried out or
            ' checked by code here.
            .Rows.Add("CeilingVIEW HD/SD", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Connect a Cat5 cable from the CeilingView(HD/SD) Control Port to the computer serial port using a RJ45 to DB9 adapter.
2) Select The CeilingVIEW (HD/SD) product.
3) Click the 'Set Loader Mode' button to put camera in serial Load mode.
4) Follow the instructions provided when the camera is ready.
5) When load is complete, cycle the power on camera.
NOTE: The Power LED does not Light in Bootloader Mode.", "19200")
            ' This key has no parenthesis, so the part-number lookup uses the whole upper-cased
            ' name as the base to match at the end of part descriptions.
            .Rows.Add("ControlVIEW HD HideAway", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Connect a Cat5 cable from the CeilingView Hideaway HD Control Port to the computer serial port using a RJ45 to DB9 adapter.
2) Select The CeilingVIEW Hideaway HD product.
3) Depress the Calibrate button in the trim ring and hold while inserting the the power connector on the CeilingVIEW Hideaway Power Interface box.
4) The Trim LED will blink on then off.
5) When load is complete, cycle the power on CeilingView Hideaway HD.
NOTE: The Trim LED does not stay Lit in Bootloader Mode; however, it blinks during the serial load.", "19200")
            ' The part-number base for this key is everything before the parenthesis, upper-cased.
            ' The sibling row below produces the same base.
            .Rows.Add("CeilingVIEW HD-18 DocCam(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 8 down.
3) Cycle power to put the camera in Camera Bootloader mode. (Note: the Power will light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' This is the 57600 sibling of the row above. A shared base name does not tie rows to
            ' a shared baud rate.
            .Rows.Add("CeilingVIEW HD-18 DocCam(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select '0'(720P/59.94) on the rotary switch, located at the rear of the camera.
2) Power Up HD-18 Camera System. 
3) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "57600")

            ' Every value is stored as a string and nothing checks that the baud column is
            ' numeric. The status display uses whatever text it holds.
            .Rows.Add("ClearVIEW HD-18(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' The instruction box is filled only when this text is non-empty. Every default row
            ' here supplies text, so a match always shows steps and a baud.
            .Rows.Add("ClearVIEW HD-18(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-18(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select '0'(720P59.94) on the rotary switch, located at the rear of the camera.
2) Power Up HD-18 Camera System.
3) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "57600")
            ' WriteXml stores each row as an element named after the table, holding the three
            ' column values. These strings become the file contents that later opens read back
            ' instead of this code.
            .Rows.Add("ClearVIEW HD-19(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-19(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally and Power LEDs will light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-19(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select '0'(720P59.94) on the rotary switch, located at the rear of the camera.
2) Power Up HD-19 Camera System.
3) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "57600")

            ' Variant rows of one unit are added one after another. Only their grid position
            ' depends on this order; matching does not.
            .Rows.Add("ClearVIEW HD-USB(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-USB(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-USB(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select '0'(720P59.94) on the rotary switch, located at the rear of the camera.
2) Power Up HD-USB Camera System.
3) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
4) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "57600")
            ' EndsWith compares the base exactly. A part description ending in A-20 matches base
            ' A-20, but one ending in A-20SE does not, so this base and the plain one below list
            ' separate part numbers.
            .Rows.Add("ClearVIEW HD-20SE(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally LED will light, the Power will not light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-20SE(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Tally and Power LEDs will light)
4) Control Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.", "19200")
            ' The base here stops before the parenthesis. It therefore matches only descriptions
            ' ending in exactly that text, not the longer SE form above.
            .Rows.Add("ClearVIEW HD-20(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 4 Up.
3) Power Up HD-20 Camera System.
(Note:(New Bootloader) the Tally LED will light and Power LED will not light)
(Note:(Old Bootloader) the Tally and Power LEDs will not light)
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            .Rows.Add("ClearVIEW HD-20(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 4 Up.
3) Power Up HD-20 Camera System.
(Note:(New Bootloader) the Tally LED will light and Power LED will light)
(Note:(Old Bootloader) the Tally and Power LEDs will not light)
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            .Rows.Add("PowerVIEW HD-22(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Power Up HD-22 Camera System. The Tally LED will light and Power LED will not light.
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            .Rows.Add("PowerVIEW HD-22(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Power Up HD-22 Camera System. The Tally LED will light and Power LED will light.
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            ' Baud 38400. The text refers to choosing files elsewhere before starting, but this
            ' form does not check that those files were chosen.
            .Rows.Add("PowerVIEW HD-22(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232) and a short Cat5 cable for connection between the device and the adapter.
NOTE: PowerVIEW HD-22 (Camera/Control) version V01.01.03 or higher required.
1) Select 'C' (Video) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 up.
3) Power cycle the HD-30 Camera. The Power LED will light, and then the Tally (Red) LED will blink slow, fast, and then go out.
NOTE: The Tally (Red) LED must blink slow, fast, and go out to indicate the camera is ready for firmware load.
4) Connect the RJ45 to DB9 adapter to the camera control port. Connect the serial cable from the adapter to the computer used to load the device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the Firmware load file (click 'Select Load File' or 'Set' button below.)
8) Select the Definition load file (click 'Set Dfn' button above the progress bar.)
9) Click start to begin load process.", "38400")

            .Rows.Add("PowerVIEW HD-30(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Power Up HD-30 Camera System. The Tally LED will light and Power LED will not light.
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            .Rows.Add("PowerVIEW HD-30(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 Up.
3) Power Up HD-30 Camera System. The Tally LED will light and Power LED will light.
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            ' This is also 38400; the status strip shows 38400,8,N,1 when the row matches.
            .Rows.Add("PowerVIEW HD-30(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232) and a short Cat5 cable for connection between the device and the adapter.
NOTE: PowerVIEW HD-30 (Camera/Control) version V01.01.03 or higher required.
1) Select 'C' (Video) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down and Dip 3 up.
3) Power cycle the HD-30 Camera. The Power LED will light, and then the Tally (Red) LED will blink slow, fast, and then go out.
NOTE: The Tally (Red) LED must blink slow, fast, and go out to indicate the camera is ready for firmware load.
4) Connect the RJ45 to DB9 adapter to the camera control port. Connect the serial cable from the adapter to the computer used to load the device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the Firmware load file (click 'Select Load File' or 'Set' button below.)
8) Select the Definition load file (click 'Set Dfn' button above the progress bar.)
9) Click start to begin load process.", "38400")

            .Rows.Add("ControlVIEW XHD", " 1) Power Up ControlVIEW XHD System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress the Menu Select and Menu Down buttons while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as the communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")

            ' Only steps 1 to 9 carry a leading space. Steps 10 to 13 already have two digits, so
            ' the text lines up as typed.
            .Rows.Add("EasyMic Ceiling MicPOD", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect One(Only one) Easy Mic (Ceiling) to Mixer Amp (either port).
 5) Connect the serial to PC.
 6) Connect power to Mixer Amp, wait 15 seconds.
 7) Start the LanneVo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.
NOTE: Mixer Amp Power LED will blink during transfer and write to Mixer Amp
NOTE: Mic Mute button will blink during transfer and write.
11) Disconnect power from Mixer Amp.
12) Set DIP 8 down.
13) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")
            .Rows.Add("CeilingMIC", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect One(Only one) CeilingMIC to Mixer Amp (either port).
 5) Connect the serial to PC.
 6) Connect power to Mixer Amp, wait 15 seconds.
 7) Start the LanneVo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.
NOTE: Mixer Amp Power LED will blink during transfer and write to Mixer Amp
NOTE: Mic Mute button will blink during transfer and write.
11) Disconnect power from Mixer Amp.
12) Set DIP 8 down.
13) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")
            .Rows.Add("PRO MIC I/O(Audio)", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect One(Only one) Easy Mic (Pro) to Mixer Amp (either port).
 5) Connect the serial to PC.
 6) Connect power to Mixer Amp, wait 15 seconds.
 7) Start the LanneVo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.
NOTE: Mixer Amp Power LED will blink during transfer and write to Mixer Amp.
NOTE: Mic Mute button will blink during transfer and write.
11) Disconnect power from Mixer Amp.
12) Set DIP 8 down.
13) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")
            ' Another text baud of 9600/19200, shown as typed with the serial suffix appended.
            .Rows.Add("PRO MIC I/O(Control/Interface)", "1) Power Up Easy Mic Pro by connecting MixerAmp.
2) Set DIP 'Update', second frm left, up.
3) Remove power from the system. re-inserting the power connector until the Blink Power LED is EasyMicPro.
4) Connect Serial cable from the RS-232 Port(lower RJ45) to your computer.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, select Start.
8) Wait for Serial Load to complete.", "9600/19200")
            .Rows.Add("EasyMic Table MicPOD", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect One(Only one) Easy Mic (Table) to Mixer Amp (either port).
 5) Connect the serial to PC.
 6) Connect power to Mixer Amp, wait 15 seconds.
 7) Start the LanneVo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.
NOTE: Mixer Amp Power LED will blink during transfer and write to Mixer Amp.
NOTE: Mic Mute button will blink during transfer and write.
11) Disconnect power from Mixer Amp.
12) Set DIP 8 down.
13) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")
            .Rows.Add("TableMIC", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect One(Only one) TableMIC to Mixer Amp (either port).
 5) Connect the serial to PC.
 6) Connect power to Mixer Amp, wait 15 seconds.
 7) Start the LanneVo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.
NOTE: Mixer Amp Power LED will blink during transfer and write to Mixer Amp.
NOTE: Mic Mute button will blink during transfer and write.
11) Disconnect power from Mixer Amp.
12) Set DIP 8 down.
13) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")


            ' The suffix in parentheses is ignored by the part-number lookup, so this row and the
            ' next share the same part list.
            .Rows.Add("EasyTalk Wireless Belt Pack(Control)", "Additional Supplies: USB micro-B to USB Type 'A'.
NOTE: The provided USB driver must be loaded for communication.
1) Open Battery compartment and Press 'sw3'.
2) while holding 'sw3' down, cycle the power off, then on.
3) Connect the Micro-B to the beltpack port located on the unit's side to the computer used to load device.
NOTE: The USB driver must be loaded on your PC to identify the bootload.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, then click start.", "19200")
            .Rows.Add("EasyTalk Wireless Belt Pack(Audio)", "Additional Supplies: USB micro-B to USB Type 'A'.
NOTE: The provided USB driver must be loaded for communication.
1) Connect the Micro-B to the beltpack port located on the unit's side to the computer used to load device.
NOTE: The USB driver must be loaded on your PC to identify the bootload.
2) Set Dip3 of SW4 Up(to battery) sets Radio On.
3) Power Up Autotrak Beltpack.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, then click start.", "9600/19200")
            .Rows.Add("EasyTalk Wireless Receiver(Control)", "1) Power Up Easy Talk Audio Receiver.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power from the system.
4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the Power LED is lighted.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start.
9) Wait for Serial Load to complete.", "9600/19200")
            .Rows.Add("EasyTalk Wireless Receiver(Audio)", "1) Power Up Easy Talk Audio Receiver.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Ensure Dip 5 Down (serial at 9600).
4) Ensure Dip 4 Up (Radio On).
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, select Start.
8) Wait for Serial Load to complete.", "9600/19200")

            .Rows.Add("Hot-Shot", "1) Power Up Hot-Shot System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power from the system.
4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the display indicates Firmware upgrade.
5) Wait for 'Firmware Load' to display on LCD window.
6) Connect Serial cable from the Control Port to your computer.
7) Start the Lannevo.
8) Select the Setup Menu and verify the available COM port.
9) Select the product, select Start.
10) Wait for Serial Load to complete.", "19200")
            ' With no parenthesis, the entire key upper-cased is the part-number base.
            .Rows.Add("EasyUSB Mixer/Amp", " 1) Disconnect power from Mixer Amp.
 2) Set DIP 8 up.
 3) Disconnect USB from Mixer Amp.
 4) Connect the serial to PC.
 5) Connect power to Mixer Amp, wait 15 seconds.
 6) Start the LanneVo.
 7) Select the Setup Menu and verify the available COM port.
 8) Select the product, select Start.
 9) Wait for Serial Load to complete.
NOTE: Power LED will blink during transfer and write.
10) Disconnect power from Mixer Amp.
11) Set DIP 8 down.
12) Reconnect Mixer Amp (USB, serial, power) for normal operation.", "38400")
            .Rows.Add("EasyUSB AudioBRIDGE", " 1) Disconnect power from AudioBRIDGE.
 2) Set DIP 8 up.
 3) Disconnect USB from AudioBRIDGE.
 4) Connect the serial to PC.
 5) Connect power to AudioBRIDGE, wait 15 seconds.
 6) Start the LanneVo.
 7) Select the Setup Menu and verify the available COM port.
 8) Select the product, select Start.
 9) Wait for Serial Load to complete.
NOTE: Power LED will blink during transfer and write.
10) Disconnect power from AudioBRIDGE.
11) Set DIP 8 down.
12) Reconnect AudioBRIDGE (USB, serial, power) for normal operation.", "38400")
            .Rows.Add("ProductionVIEW", " 1) Power Up ProductionView System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Remove power from the system.
 4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the display indicates Firmware upgrade.
 5) Wait for 'Firmware Load' to display on LCD window.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW FX", " 1) Power Up ProductionView FX System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Remove power from the system.
 4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the display indicates Firmware upgrade.
 5) Wait for 'Firmware Load' to display on LCD Window.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW SJ", " 1) Power Up ProductionView SJ System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Remove power from the system.
 4) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the display indicates Firmware upgrade.
 5) Wait for 'Firmware Load' to display on LCD Window.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start.
10) Wait for Serial Load to complete.", "19200")
            ' This key ends in a space. The load match is exact apart from case, so the selected
            ' name must carry the same trailing space to find this row. One cell holds two
            ' procedures separated by a blank line, and both show together.
            .Rows.Add("ProductionVIEW HD ", "If currently loaded rev is V02.xx.xx):

 1) Power Up ProductionVIEW HD System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector. 
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.

If currently loaded rev is V01.xx.xx):
WARNING: Any deviation in these procedures could disable your system If your system does not reboot automatically after the firmware upgrade, call Tech support. Do not cycle the power on system.
 1) Power Up ProductionVIEW HD System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
Warning): Once process is initiated, it must complete successfully. If any error occurs, the system will have to be returned to the factory for re-load.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW HD-MV(Control)", " 1) Power Up ProductionVIEW HD-MV System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW HD-MV(Video)", "1) Power Up ProductionVIEW HD-MV System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Depress and hold the recessed button near the Power cable.
4) Continue the procedure until the 'Video Passthrough' is displayed .
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu, verify same COM port as communication test.
8) Select the product, then click start.
9) Wait for Serial Load to complete. Cycle Power after firmware load is complete.", "9600")
            ' This key ends in two spaces, and a match needs both. The part-number base likewise
            ' keeps the spaces, so descriptions must end with them too.
            .Rows.Add("ProductionVIEW HD-SDI  ", "If currently loaded rev is V02.xx.xx):

 1) Power Up ProductionVIEW HD-SDI System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.

If currently loaded rev is V01.xx.xx): 
WARNING: Any deviation in these procedures could disable your system. If your system does not reboot automatically after the firmware upgrade, call Tech support. Do not cycle the power on system.
 1) Power Up ProductionVIEW HD-SDI System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector. 
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
Warning: Once process is initiated, it must complete successfully. If any error occurs, the system will have to be returned to the factory for re-load.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW HD-SDI MV(Control)", " 1) Power Up ProductionVIEW HD-SDI MV System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress and hold the recessed button near the Power cable while inserting the the power connector.
 5) Continue the procedure until the Master Power button is illuminated.
Warning: Once process is initiated, it must complete successfully. If any error occurs, the system will have to be returned to the factory for re-load.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")
            .Rows.Add("ProductionVIEW HD-SDI MV(Video)", "1) Power Up ProductionVIEW HD-SDI MV System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Depress and hold the recessed button near the Power cable.
4) Continue the procedure until the 'Video Passthrough' is displayed.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu, verify same COM port as communication test.
8) Select the product, then click start.
9) Wait for Serial Load to complete. Cycle Power after firmware load is complete.", "9600")

            ' The parenthesised suffix differs from its two siblings, but the part-number base is
            ' the same for all three.
            .Rows.Add("ProductionVIEW HD-SDI MV(INTRLC)", "1) Power Up ProductionVIEW HD-SDI MV System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Depress and hold the recessed button near the Power cable.
4) Continue the procedure until the 'Video Passthrough' is displayed.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu, verify same COM port as communication test.
8) Select the product, then click start.
9) Wait for Serial Load to complete. Cycle Power after firmware load is complete.", "9600")

            ' The blank lines inside the literal are stored in the text and appear as empty lines
            ' in the instruction box.
            .Rows.Add("ProductionVIEW PCC", "If currently loaded rev is V02.xx.xx):

1) Power Up ProductionVIEW PCC System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Disconnect the power connector. 
4) Depress the Master Power button while inserting the the power connector. Release after Master Power lightes.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu, verify same COM port as communication test.
8) Select the product, then click start.
9) Wait for Serial Load to complete.

If currently loaded rev is V01.xx.xx):
WARNING: Any deviation in these procedures could disable your system. If your system does not reboot automatically after the firmware upgrade, call Tech support. Do not cycle the power on system.
 1) Power Up ProductionVIEW PCC System.
 2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
 3) Disconnect the power connector.
 4) Depress the Master Power button while inserting the the power connector. The display will count up to 4.00 sec.
 5) Release the Master Power. then hold again until the Master Power button is illuminated. 
Warning: Once process is initiated, it must complete successfully. If any error occurs, the system will have to be returned to the factory for re-load.
 6) Connect Serial cable from the Control Port to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu, verify same COM port as communication test.
 9) Select the product, then click start.
10) Wait for Serial Load to complete.", "19200")


            ' Here the parenthesis follows a space, so the cut base ends in a space. Matching part
            ' descriptions must end with that space as well.
            .Rows.Add("Quick-Connect CCU (OEM Cameras)", "1) Connect a network cable from the Quick Connect CCU 'RS-232 IN' Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power.
4) Depress the left most Button(CCU Control/Scene A) while inserting. the power connector. The display will indicate a Firmware load.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start. 
9) Wait for Serial Load to complete.", "19200")

            ' The shared prefix uses a hyphen in this key and a space in the next one. The exact
            ' EndsWith comparison treats them as different bases.
            .Rows.Add("Quick-Connect CCU CAT-5(Control)", ">1) Connect a network cable from the Quick Connect CCU2 Cat5 'RS-232 IN' Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power.
4) Depress and hold the recessed button near the Power cable. The Tally light will blink once to indicate ready for firmware load.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start.
9) Wait for Serial Load to complete.", "19200")
            .Rows.Add("Quick Connect CCU WL(Control)", "1) Connect a network cable from the Quick Connect CCU2 Wireless 'RS-232 IN' Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power.
4) Depress and hold the recessed button near the Power cable. The Tally light will blink once to indicate ready for firmware load.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start.
9) Wait for Serial Load to complete.", "19200")
            .Rows.Add("Quick-Connect CCU CAT-5(Video)", "NOTE: Quick-Connect CCU CAT-5(Control) version V01.01.14 or higher required.
1) Allow the CCU CAT-5 to power up.
2) Depress and hold the recessed button near the Power cable until 'Tunnel Mode' is displayed on LCD display
3) Connect a network cable from the Quick Connect CCU2 CAT-5 'RS-232 IN' Port to a RJ45 to DB9 adapter. Connect cable from the adapter to the computer used to load device.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, select Start.
7) Wait for Serial Load to complete.", "57600")
            ' The apostrophe sits inside the parenthesised suffix, so the part lookup never sees
            ' it. WriteXml escapes characters as needed when saving.
            .Rows.Add("Quick-Connect CCU CAT-5(Video'A')", "NOTE: Quick-Connect CCU CAT-5(Control) version V01.01.14 or higher required.
1) Allow the CCU CAT-5 to power up.
2) Rotate CCU front panel knob clockwise to Version info screen and verify 'A' is displayed to the left of the FPGA date code
3) Depress and hold the recessed button near the Power cable until 'Tunnel Mode' is displayed on LCD display
4) Connect a network cable from the Quick Connect CCU2 CAT-5 'RS-232 IN' Port to a RJ45 to DB9 adapter. Connect cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, select Start.
8) Wait for Serial Load to complete.", "57600")
            .Rows.Add("Quick Connect CCU FB(Control)", "1) Connect a network cable from the Quick Connect CCU2 Fiber 'RS-232 IN' Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power.
4) Depress and hold the recessed button near the Power cable. The Tally light will blink once to indicate ready for firmware load. 
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start.
9) Wait for Serial Load to complete.", "19200")
            ' Baud 57600, giving 57600,8,N,1 on a match.
            .Rows.Add("Quick Connect CCU FB(Video)", "1) Unplug power to camera, Remove Fiber cable.
2) Remove Fiber Transiever.
3) Connect a network cable from the Quick Connect CCU2 Fiber 'RS-232 to Camera' Port to a  RJ45 to DB9 adapter and Null modem adapter. Connect cable from the adapter to the computer used to load device.
4) Re-apply Power to camera.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, select Start.
8) Wait for Serial Load to complete.", "57600")

            ' This key's base differs only in letter case from the rows below. Both lookups
            ' upper-case, so all three resolve to the same base and the same part numbers.
            .Rows.Add("Reveal HD-18(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down.
3) Power Up HD-18 Camera System. 
(Note: the Tally LED will light, the Power will not light).
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            ' The upper-case spelling here matches the same selected names as the mixed-case row
            ' above.
            .Rows.Add("REVEAL HD-18(Motor)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'B'(Motor Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 10 down.
3) Power Up HD-18 Camera System. 
(Note: the Tally LED will light, the Power will not light)
4) Cycle power to put the camera in Camera Bootloader mode.
5) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, then click start.", "19200")
            .Rows.Add("REVEAL HD-18(Video)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'C'(Video) on the rotary switch, located at the rear of the camera.
2) Power Up HD-18 Camera System. 
3) Connect RJ45 to DB9 adapter to the camera Control Port. Connect the serial cable from the adapter to the computer used to load device.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, then click start.", "57600")

            ' The text describes a mode that takes effect on a later power cycle. This form only
            ' shows that text.
            .Rows.Add("TrackVIEW", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232), a short Cat5 cable for connection between the device and the adapter and a null modem adapter between the RJ45 to DB9 adapter and the computer.
1) Power Up TrackVIEW.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Enter 'Fload On' command to flag Serial Loader mode.
NOTE: The above mode flag is activated on the next power cycle.
4) Cycle power on TrackVIEW.
5) Connect a cat5 cable from the 'Tracking Camera Control' Port to an RJ45 to DB9 adapter. Then attach a NULL modem adapter and a serial cable to the computer which will be used to load the firmware.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select product, Select Start. 
NOTE: No Panel LED's Light in Bootloader Mode", "19200")

            .Rows.Add("UXHD CrossPoint(Control)", "1) Power Up UXHD CrossPoint.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Remove power.
4) Depress the Menu Down and Menu Cancel buttons while inserting the power connector. The display will indicate a Firmware load.
5) Connect Serial cable from the Control Port to your computer.
6) Start the Lannevo.
7) Select the Setup Menu and verify the available COM port.
8) Select the product, select Start. 
9) Wait for Serial Load to complete.
NOTE: No Panel LED's Light in Bootloader Mode. ", "19200")
            .Rows.Add("UXHD CrossPoint(Video)", "1) Power Up UXHD CrossPoint System.
2) Verify communication with the control system (which is to be loaded) prior to bootload to ensure your computer can communicate.
3) Connect Serial cable from the Control Port to your computer.
4) Start the Lannevo.
5) Select the Setup Menu, verify same COM port as communication test.
6) Select the product, then click start.
7) Wait for Serial Load to complete. Cycle Power after firmware load is complete.", "9600")
            ' A single 9600 rate.
            .Rows.Add("Wallview Hideaway", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
 1) Power Up the WallVIEW Hideaway system.
 2) Verify communication with the camera system prior to bootload to ensure your computer can communicate.
 3) Open WallVIEW Hideaway Door.
 4) Remove power.
 5) While holding in the upper limit switch, restore Power.
 6) Connect a network cable from the Serial 'IN Port' to an RJ45 to DB9 adapter. Then, attach the serial cable to your computer.
 7) Start the Lannevo.
 8) Select the Setup Menu and verify the available COM port.
 9) Select the product, select Start. 
10) Wait for Serial Load to complete.", "9600")

            .Rows.Add("Quick-Connect DVI/HDMI SR Interface", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Remove power from the system.
2) Depress and hold the recessed button near the Power cable in while re-inserting the the power connector until the display indicates Firmware upgrade.
3) Connect Serial cable from the 'to Camera' Port to your computer.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, select Start.
7) Wait for Serial Load to complete.", "19200")

            ' The instruction box shows the steps in full. The grid's Instruction column shows the
            ' same string in a single cell.
            .Rows.Add("WEBBi(Front Panel/Display)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232), Null modem, and a short Cat5 cable for connection between the device and the adapter.
1) Remove power from the system.
2) Flip Dip 5 down, and restore power to system. Blank display indicates bootloader mode active.
3) Connect Serial cable from the 'Video Control' Port to your computer with RJ45 to DB9 adapter, CAT5 cable, and a null modem adapter.
4) Start the Lannevo.
5) Select the Setup Menu and verify the available COM port.
6) Select the product, select Start.
7) Wait for Serial Load to complete.
8) Restore Dip 5 to the Up position.", "19200")

            ' After the parenthesis is cut, each of these rows keeps a different base, so none of
            ' them shares part numbers with the others.
            .Rows.Add("ZoomSHOT(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 6 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Power will light momentarily and then off)
4) RS-232 Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.
NOTE:  Load is complete when power and tally LED light (purple).", "19200")

            ' The underscore is part of the base name, so a part description must end with it
            ' exactly to match.
            .Rows.Add("ZoomSHOT_20(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 6 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Power will light momentarily and then off)
4) RS-232 Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.
NOTE:  Load is complete when power and tally LED light (purple).", "19200")

            ' This differs from the previous row only by its digits before the parenthesis, giving
            ' a separate part-number base.
            .Rows.Add("ZoomSHOT_30(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 6 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Power will light momentarily and then off)
4) RS-232 Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.
NOTE:  Load is complete when power and tally LED light (purple).", "19200")

            ' This key and the next one differ before the parenthesis, so each gets its own
            ' part-number base.
            .Rows.Add("WideSHOT(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 6 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Power will light momentarily and then off)
4) RS-232 Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.
NOTE:  Load is complete when power and tally LED light (purple).", "19200")

            ' This is the last default row. The table now holds the complete list that the write
            ' below saves.
            .Rows.Add("WideSHOT SE(Camera/Control)", "Additional Supplies: RJ45 to DB9 adapter (Evvivel Part Number 998-1001-232). and a short Cat5 cable for connection between the device and the adapter.
1) Select 'A'(Camera Side) on the rotary switch, located at the rear of the camera.
2) Set dip position 6 down and Dip 3 Up.
3) Cycle power to put the camera in Camera Bootloader mode.
(Note: the Power will light momentarily and then off)
4) RS-232 Port to a  RJ45 to DB9 adapter. Connect the serial cable from the adapter to the computer used to load device.
5) Start the Lannevo.
6) Select the Setup Menu and verify the available COM port.
7) Select the product, then click start.
NOTE:  Load is complete when power and tally LED light (purple).", "19200")

        End With


        ' write instructions to file
        Try
            ' This write follows every default load, on first open and on every rebuild. When it
            ' succeeds, the file holds exactly the default list and any rows previously in it are
            ' gone.
            dsDataInstructionsTable.WriteXml(ModSettings.sUserApplicationDirectory & "\LanneVo_Instructions.xml")
        Catch ex As Exception
            ' A write failure is reported and swallowed. The table still holds the defaults for
            ' this session, but the file is not updated, so the next open either builds the
            ' defaults again or reads the older file.
            MsgBox("Load product instructions table failed. " & ex.Message, MsgBoxStyle.Critical, "LanneVo-LoadProductLoadInstructions")

        End Try

    End Sub


    '---------------------------------------------------------------------------------------
    ' procedure : RebuildInstructionTable
    ' Date      : 10/25/2011
    ' Purpose   : rebuild the instruction table from the defaults and redisplay
    '---------------------------------------------------------------------------------------
    '
    Public Sub RebuildInstructionTable()

        ' A rebuild repeats the load sequence but forces the defaults. SetupGrid may read the
        ' file, then LoadProductLoadInstructionsTable clears those rows, refills the defaults and
        ' overwrites the file. SelectedProductName must be set before this call, since every step
        ' below reads it.
        lblProduct.Text = "Load instructions for " & sSelectedProductName

        ' As in Load, the instruction text and the baud rate are reset, so a product with no
        ' matching row shows neither the previous product's steps nor its baud rate.
        txtUserInstructions.Text = "Not available at this time"
        SS_Status.Items.Item(0).Text = "" 'baud rate

        ' This rebuilds the grid columns and the table columns, then fills the table from the file
        ' or the defaults.
        SetupGrid() ' setup the used data grid table
        ' The rows SetupGrid just read are cleared here and replaced by the built-in list, which
        ' is then written back to the file.
        LoadProductLoadInstructionsTable()

        ' set focus on selected product
        If DGV_Instructions.Rows.Count > 0 Then

            ' This is the same whole-name, case-insensitive match as in Load, where the later of
            ' two matches wins. Unlike Load, the grid's first displayed row is not reset, so the
            ' scroll position stays where it was.
            For Each ThisRow In DGV_Instructions.Rows

                ' look for selected product name
                If (ThisRow.Cells(0).Value.ToString.ToUpper = sSelectedProductName.ToUpper) Then
                    ' found it, display instructions
                    If ThisRow.Cells(1).Value IsNot Nothing AndAlso _
                       ThisRow.Cells(1).Value.ToString.Length > 0 Then
                        ' As in Load, the baud changes only together with non-empty instruction
                        ' text. For a row whose baud is 57600, it becomes 57600,8,N,1.
                        txtUserInstructions.Text = ThisRow.Cells(1).Value
                        '       Selected product found, fill in baudrate
                        SS_Status.Items.Item(0).Text = ThisRow.Cells(2).Value.ToString & ",8,N,1" 'baud rate
                    End If

                End If

            Next ' product search

        End If

        ' The part numbers follow the newly selected product as well.
        LoadAssociatedPartNumbers() ' contruct and load associated part numbers of this product

        ' This forces an immediate repaint of the form and its child controls, so the new label,
        ' text, status and part numbers show before control returns to the caller.
        Me.Refresh()

    End Sub

    '---------------------------------------------------------------------------------------
    ' procedure : frmInstructions_FormClosing
    ' Date      : 09/21/2011
    ' Purpose   : on form closing, clear the show instruction flag
    '---------------------------------------------------------------------------------------
    '
    Private Sub frmInstructions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' FormClosing runs for the cancel button, the window's close box and a Close call alike,
        ' so each of these paths clears the module-wide flag.
        ModSettings.bInstructionsActive = False

    End Sub

    '---------------------------------------------------------------------------------------
    ' procedure : LoadAssociatedPartNumbers
    ' Date      : 11/29/2011
    ' Purpose   : search products and part number database and loade the part number that
    '             are associated of this product.
    '---------------------------------------------------------------------------------------
    '
    Private Sub LoadAssociatedPartNumbers()
        ' This is a working copy of the name. Once upper-cased and cut at the first parenthesis,
        ' it becomes the base matched against part descriptions.
        Dim sTempProductName As String = "" ' temporary buffer of the product

        Try
            ' The box is cleared first so a rebuild never adds to the previous product's list. If
            ' nothing matches, the box stays empty.
            txtPartNumbers.Clear()

            ' For example, a selected name of Ab x(Motor) becomes AB X(MOTOR) here and AB X after
            ' the cut below. An empty name skips the search, leaving the box empty.
            sTempProductName = sSelectedProductName.ToUpper ' insure that we convert the same case

            '
            ' Seach part number table and load all associated products
            '
            If (sTempProductName.Length > 0) Then

                ' check to see if overides are needed
                If sTempProductName.Contains("(") Then
                    ' Only the text before the first parenthesis is kept. If a space comes before
                    ' the parenthesis, the base keeps that trailing space, and descriptions must
                    ' end with it to match.
                    sTempProductName = sTempProductName.Substring(0, sTempProductName.IndexOf("("))
                End If

                ' insure we are loading the right part number due to overide control 
                For Each rowDataCol In ModSettings.dsDataPartNumberTable.Rows
                    ' Column 1 of the part-number table is compared as the description, and column
                    ' 0 supplies the part number. A row matches when its upper-cased description
                    ' ends with the base, and EndsWith alone decides this, since text that ends
                    ' with the base also contains it. With base AB X, a description ending AB X
                    ' matches, while one ending AB XL, or one only starting with AB X, does not.
                    If rowDataCol.Item(1).ToString.ToUpper.Contains(sTempProductName.ToUpper) AndAlso _
                       rowDataCol.Item(1).ToString.ToUpper.EndsWith(sTempProductName.ToUpper) Then
                        ' Part numbers are joined in table order, each trimmed and separated by a
                        ' comma and a space. For example, matches 100 and then 200 give 100, 200.
                        If txtPartNumbers.Text.Length > 0 Then
                            txtPartNumbers.Text = Trim(txtPartNumbers.Text) & ", " & Trim(rowDataCol.Item(0).ToString())
                        Else
                            txtPartNumbers.Text = Trim(rowDataCol.Item(0).ToString())
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            ' Any exception here is shown in a message box, and End then stops the whole
            ' application at once. No later code in this form, and no closing handler, runs after
            ' it.
            MsgBox("Load Part numbers failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-rbtnControl_MouseDown")
            End

        End Try

    End Sub


End Class
