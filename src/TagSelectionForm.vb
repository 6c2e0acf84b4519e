' Handles focus leaving a sidebar control by moving the highlighted selection to that control's
' tag once the user confirms. On OK, every matching button in CtlSidebarPanel is reset to salmon,
' and the newly selected one is painted light green. The chosen tag is stored in selectedTag,
' which later calls compare against.
Imports stmcommon.libuserstuff
Imports stmcommon.LibGlobals
Imports System.IO, System.Text, System.Xml, LibPQGlobals, System.Collections

Partial Friend NotInheritable Class TagSelectionForm
    Inherits Form

#Region "Panel Controls"

    Private Sub CtlButtonPanel_Leave(sender As Object, e As EventArgs)

        ' Nothing happens while the form is disabled, so leave events fired then never change the
        ' selection.
        If Me.Enabled Then
            'Change the backcolor to maintain consistency
            Dim c As Control = DirectCast(sender, Control)
            If c.Tag IsNot Nothing Then
                ' A control whose tag equals the panels text is never selectable, and the same
                ' test at the recolor step keeps its color untouched.
                If mylanguages.gb(INT_PANELS).Equals(CStr(c.Tag)) = False Then
                    ' Leaving the control that is already selected asks nothing and changes
                    ' nothing.
                    If selectedTag.Equals(CStr(c.Tag)) = False Then
                        ' Only Cancel aborts; any other dialog result goes ahead with the switch.
                        If MessageBox.Show(mylanguages.fr(INT_LEAVING, INT_ITEMTRANSFER) & " " & CStr(c.Tag), Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, msgBoxOptions) <> Windows.Forms.DialogResult.Cancel Then
                            pnlButtonPanel = New Panel()
                            Dim cp As Control
                            For Each cp In CtlSidebarPanel.Controls
                                ' The types must match exactly, so a control of a derived type is
                                ' neither recolored nor selected.
                                If cp.GetType Is OtherButton.GetType Then
                                    If mylanguages.gb(INT_PANELS).Equals(cp.Tag) = False Then
                                        cp.BackColor = Color.Salmon
                                    End If
                                End If
                                cp.Refresh()
                            Next
                            'Reset the color for the pollpanel
                            If sender.GetType Is OtherButton.GetType Then
                                c.BackColor = Color.LightGreen
                                selectedTag = c.Tag
                            Else
                                For Each cp In CtlSidebarPanel.Controls
                                    If Not cp.Tag Is Nothing Then
                                        If CStr(cp.Tag).Equals(CStr(c.Tag)) Then
                                            If cp.GetType Is OtherButton.GetType Then
                                                cp.BackColor = Color.LightGreen
                                                cp.Refresh()
                                                selectedTag = c.Tag
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                            Trace.WriteLine(mylanguages.gb(INT_SETTINGFACCO) + selectedTag)
                        End If
                    End If
                End If
            End If
        End If

    End Sub
#End Region
End Class
