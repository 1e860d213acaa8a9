' Finds one firmware section in a load file and switches the form between its idle and loading
' states. CheckCAT5_FPGAFile reads lines through the shared rdrLoadFile reader. A line starting
' with LGOOD opens a section, which counts only if one of its S0 lines contains the reference
' string, and the next S9 line closes it. The section's line range and character count come back
' through the ByRef arguments. DisableForLoad sets which controls are enabled and the shared
' firmware-transfer flags.
Option Strict On

Imports System
Imports System.IO.Ports
Imports Microsoft.Win32.Registry

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function CheckCAT5_FPGAFile(ByVal strLoadFilePath As String, ByVal sRefString As String, ByRef nFileStart As Integer, ByRef nFileEnd As Integer, ByRef nFileLen As Long) As Boolean

        Dim sLine As String = ""
        Dim nLineCount As Integer = 0
        ' Stays -1 if a matching S0 and S9 come before any LGOOD line, so nFileStart is then -1.
        Dim nLGoodLine As Integer = -1
        Dim nSectionLen As Long = 0
        Dim bGoodSectionFound As Boolean = False

        Try
            rdrLoadFile = System.IO.File.OpenText(strLoadFilePath)
        Catch ex As Exception
            Return False
        End Try

        Do While Not rdrLoadFile.EndOfStream
            sLine = rdrLoadFile.ReadLine
            ' Lengths leave out line terminators because ReadLine strips them.
            nSectionLen += sLine.Length
            If sLine.StartsWith("LGOOD") Then
                nLGoodLine = nLineCount
                ' Restarts the count at the LGOOD line and drops any match from the previous
                ' section.
                nSectionLen = (sLine.Length)
                bGoodSectionFound = False
            End If
            nLineCount = nLineCount + 1
            If sLine.StartsWith("S0") Then
                If sLine.Contains(sRefString) Then
                    bGoodSectionFound = True
                End If
            ElseIf sLine.StartsWith("S9") And bGoodSectionFound Then
                nFileStart = nLGoodLine
                nFileEnd = nLineCount
                nFileLen = nSectionLen

                If Not rdrLoadFile Is Nothing Then
                    rdrLoadFile.Close()
                End If
                Return True
            End If

        Loop
        If Not rdrLoadFile Is Nothing Then
            rdrLoadFile.Close()
        End If
        ' If the file fails to open, the ByRef values are left unchanged.
        nFileStart = -1
        nFileEnd = -1
        nFileLen = 0
        Return False

    End Function
    Public Sub DisableForLoad(ByVal bDisableNow As Boolean)

        If bDisableNow Then ' true we are downloading now
            GroupBox1.Enabled = False
            CboProducts.Enabled = False
            BtnStart.Enabled = True
            BtnNewLoadFile.Enabled = False

            bFirmwareUpgradeActive = True
            bFirmwareTransferComplete = False
        Else
            GroupBox1.Enabled = True
            CboProducts.Enabled = True
            ' Start is enabled only if a file name label holds more than four characters.
            If (lblLoadFileName.Text.Length > 4) Or (btnSetDefintionFileName.Visible And lblDefinitionFileName.Text.Length > 4) Then
                BtnStart.Enabled = True
            Else : BtnStart.Enabled = False
            End If
            BtnNewLoadFile.Enabled = True
            bFirmwareUpgradeActive = False
            bFirmwareTransferComplete = True
            BtnStart.Text = "Start"
            ToolTips.SetToolTip(BtnStart, "Start firmware load")

            ' Clears the failure and cancel flags so the next load does not inherit them.
            bLoadfailed = False
            bUserCancel = False
            btnSetLoadFileName.Enabled = True
            btnClearLoadFileName.Enabled = True
            btnClearDefintionFileName.Enabled = True
            btnSetDefintionFileName.Enabled = True
        End If

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
