''' <summary>
''' A console form that sends typed commands to a service through a XenBackupController, which the
''' constructor creates. Pressing Enter sends the text and logs it in the list box with a timestamp,
''' followed by each non-empty line of the answer. Sent commands go into a history of at most ten
''' entries, newest first, which the Up and Down keys recall into the text box. If the controller
''' could not be created, Enter does nothing, and closing the form disconnects the controller while
''' ignoring any error.
''' </summary>
Public Class fServiceCommand
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.ListBox1.Items.Clear()
    End Sub

    Private Sub fServiceCommand_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' If the constructor failed, ServiceControl is Nothing and this call throws, but the
            ' empty Catch lets the form close anyway.
            Me.ServiceControl.Disconnect()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stays Nothing when construction throws, which is why the Enter handler checks it before use.
    ''' </summary>
    Private ServiceControl As XenBackupController

    Private Sub fServiceCommand_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.txtCommand.Focus()
    End Sub

    ''' <summary>
    ''' Command history with the newest at index 0, trimmed after each send so it holds at most ten
    ''' entries.
    ''' </summary>
    Private commandlist As New ArrayList
    Private commandindex As Integer = -1

    Private Sub txtCommand_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown
        ' Up and Down recall the history, kept newest first at index 0; -1 is the empty line.
        Select Case e.KeyCode
            Case Keys.Up
                Try
                    ' Reading past the end of the history throws ArgumentOutOfRangeException,
                    ' which the Catch turns into a reset to -1 while the text box keeps its last
                    ' recalled command; for example, with two entries, Up from index 1 tries index
                    ' 2.
                    If commandindex < 10 Then
                        commandindex += 1
                        If (Not commandlist.Item(commandindex) = String.Empty) Then
                            Me.txtCommand.Text = CType(commandlist.Item(commandindex), String)
                            Me.txtCommand.SelectAll()
                        End If

                    End If

                Catch ex As Exception
                    commandindex = -1
                End Try
            Case Keys.Down
                Try
                    ' Down stops at index 0, so from -1 or 0 it changes nothing.
                    If commandindex > 0 Then
                        commandindex -= 1
                        If (Not commandlist.Item(commandindex) = String.Empty) Then
                            Me.txtCommand.Text = CType(commandlist.Item(commandindex), String)
                            Me.txtCommand.SelectAll()
                        End If

                    End If

                Catch ex As Exception
                    commandindex = 0
                End Try
        End Select
    End Sub

    Private Sub txtCommand_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCommand.KeyPress
        Select Case e.KeyChar
            ' Enter arrives as character 13.
            Case Microsoft.VisualBasic.ChrW(Keys.Enter)
                If Not ServiceControl Is Nothing Then
                    If (Not CType(Me.txtCommand.Text, String) = String.Empty) Then
                        Dim inow As Integer = Me.ListBox1.Items.Add(CStr(Microsoft.VisualBasic.DateAndTime.Now) & " > " & Me.txtCommand.Text)
                        ' Setting TopIndex to the index Add returned scrolls the list so the
                        ' newest line is visible.
                        Me.ListBox1.TopIndex = inow
                        Dim serviceAnswer As String = String.Empty
                        If (ServiceControl.ExecuteCommandStr(Me.txtCommand.Text, serviceAnswer)) Then
                            ' The answer is split on carriage returns, and the empty pieces this
                            ' produces are skipped below.
                            Dim ary() As String = serviceAnswer.Split(Chr(Keys.Enter))
                            For Each answer As String In ary
                                If (Not answer = String.Empty) Then
                                    Dim i As Integer = Me.ListBox1.Items.Add(CStr(Microsoft.VisualBasic.DateAndTime.Now) & " > " & answer)
                                    Me.ListBox1.TopIndex = i
                                End If

                            Next
                        Else
                            ' Shown whenever ExecuteCommandStr returns False.
                            Dim i As Integer = Me.ListBox1.Items.Add("Der Dienst läuft nicht.")
                            Me.ListBox1.TopIndex = i
                        End If

                        commandlist.Insert(0, Me.txtCommand.Text)
                        Me.txtCommand.Text = String.Empty
                        Me.txtCommand.SelectAll()
                        ' Removes entries from the end down to index 10; for example, with 11
                        ' entries only index 10 is removed, and with ten or fewer the loop does
                        ' not run.
                        For i As Integer = commandlist.Count - 1 To 10 Step -1
                            commandlist.RemoveAt(i)
                        Next
                        ' Resetting to -1 makes the next Up recall index 0, the command just sent.
                        commandindex = -1
                    End If
                End If


        End Select
    End Sub

    Private Sub txtCommand_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCommand.TextChanged

    End Sub

    Public Sub New()


        InitializeComponent()


        Try
            Me.ServiceControl = New XenBackupController(True)

        Catch ex As Exception

        End Try


    End Sub

End Class
