' Lets the user copy data files back into the Exports folder. The list shows files in
' ScanData.DataDir matching Base.This.Pattern that have no same-named file in Exports. Timer_Tick
' rebuilds this list on each tick and after a restore, so a restored file drops out of it. mTimer
' decides whether the timer is rearmed, and CleanUp clears it to stop refreshing.
Imports System.Windows.Forms
Imports System.IO
Imports ScannerBase

Public Class FrmRestore

    Dim mTimer As Boolean
    Dim DirPath As String

    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)

        DirPath = Base.This.AppPath & "\Exports"

        mTimer = True
        ' Fills the list at once instead of waiting for the first tick.
        Timer_Tick(Me, New EventArgs())
    End Sub

    Protected Overrides Sub CleanUp()
        mTimer = False
        Timer.Enabled = False

        MyBase.CleanUp()
    End Sub

    Private Sub MuRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuRestore.Click
        If LBFiles.SelectedItem Is Nothing Then
            Return
        End If

        Try
            ' File.Copy does not overwrite, so it throws if the target already exists or the
            ' source is gone; the exception is swallowed and the list is not refreshed.
            File.Copy(Path.Combine(ScanData.DataDir, LBFiles.SelectedItem.ToString()), Path.Combine(DirPath, LBFiles.SelectedItem.ToString()))

            Timer_Tick(sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuClose.Click
        Close(FormsType.IO, Nothing)
    End Sub

    Private Sub FrmRestore_HotKeyPressed(ByVal key As Integer) Handles MyBase.HotKeyPressed
        ' Key 1 restores only when a file is selected; every other key closes the form.
        Select Case key
            Case 1
                If MuRestore.Enabled = True Then
                    MuRestore_Click(Me, EventArgs.Empty)
                End If
            Case Else
                MuClose_Click(Me, EventArgs.Empty)
        End Select
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' The timer is off while the list is rebuilt and is rearmed only if mTimer is still True.
        Timer.Enabled = False
        Dim lastSel As String = String.Empty
        Dim lastIndex As Integer = 0
        LBFiles.BeginUpdate()
        If LBFiles.SelectedItem IsNot Nothing Then
            lastSel = LBFiles.SelectedItem.ToString()
            lastIndex = LBFiles.SelectedIndex
        End If

        LBFiles.Items.Clear()
        For Each str As String In Directory.GetFiles(ScanData.DataDir, Base.This.Pattern)
            If Not File.Exists(Path.Combine(DirPath, Path.GetFileName(str))) Then
                str = Path.GetFileName(str)
                LBFiles.Items.Add(str)

                ' The selection follows the same file name if that file is still listed.
                If str = lastSel Then
                    lastIndex = LBFiles.Items.Count - 1
                End If
            End If
        Next
        ' Otherwise the old index is clamped: index 3 with two files left becomes 1, and an empty
        ' list gives -1, which clears the selection.
        If lastIndex >= LBFiles.Items.Count Then
            lastIndex = LBFiles.Items.Count - 1
        End If
        LBFiles.SelectedIndex = lastIndex
        LBFiles.EndUpdate()
        Timer.Enabled = mTimer
    End Sub

    Private Sub LBFiles_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LBFiles.SelectedValueChanged
        MuRestore.Enabled = (LBFiles.SelectedItem IsNot Nothing)
    End Sub
End Class
