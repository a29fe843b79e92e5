' Deletes a XenServer VM or snapshot, optionally destroying the virtual disks behind its VBDs
' after a yes/no prompt, and reports errors in a message box instead of throwing.
Imports XenAPI
Imports XENCommon.Compression
Imports ICSharpCode.SharpZipLib.Zip
Imports Xen.Backup

Friend Module XENBackupTool

    Friend Function DestroyVM(ByVal Session As Session, ByVal VMRef As XenRef(Of VM)) As Boolean
        Dim VBDs As List(Of XenRef(Of VBD))
        Dim VDIRef As XenRef(Of VDI)
        Dim x As Integer
        Try
            DestroyVM = False
            If Not VMRef Is Nothing Then
                VBDs = VM.get_VBDs(Session, VMRef.opaque_ref)
                If VBDs.Count > 0 Then
                    If MsgBox("Sollen die Virtuellen Disks des Snapshots ebenfalls gelöscht werden?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        For x = 0 To VBDs.Count - 1
                            Try
                                ' A failure on one disk is shown and the loop moves on to the next
                                ' VBD; VBDs whose VDI is the null reference have no disk to
                                ' destroy.
                                VDIRef = VBD.get_VDI(Session, VBDs(x).opaque_ref)
                                If VDIRef.opaque_ref <> "OpaqueRef:NULL" Then
                                    VDI.destroy(Session, VDIRef)
                                End If
                            Catch ex As Exception
                                MsgBox(ex.Message, MsgBoxStyle.Critical)
                            End Try
                        Next
                    End If
                End If
                ' Reached whether or not disks were deleted; the result becomes True only if this
                ' call returns without error.
                VM.destroy(Session, VMRef.opaque_ref)
                DestroyVM = True
            End If
        Catch ex As Failure
            MsgBox(DisplayTool.FormatXENError(ex), MsgBoxStyle.Critical)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Function

End Module
