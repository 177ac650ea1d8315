' Customizes the designer's array editor so that an existing array of elements can be edited but
' not resized. The dialog opens centered on its parent, its add/remove panel is disabled, and the
' property grid's help pane is shown. Several items may be selected and edited together.
Imports System.ComponentModel.Design
Imports System.Reflection

<DebuggerNonUserCode()> _
Public Class ElementArrayEditor
    Inherits ArrayEditor

    Public Sub New(ByVal arrayType As System.Type)
        MyBase.New(arrayType)
    End Sub

    Protected Overrides Function CreateCollectionForm() As CollectionForm
        Dim form As CollectionForm = MyBase.CreateCollectionForm()
        form.StartPosition = FormStartPosition.CenterParent
        form.Controls("overArchingTableLayoutPanel").Controls("addRemoveTableLayoutPanel").Enabled = False
        ' The grid is reached through the dialog's non-public field by reflection; if the field or
        ' its value is absent, the help pane keeps its default setting.
        Dim browserField As FieldInfo = form.GetType.GetField("propertyBrowser", BindingFlags.Instance Or BindingFlags.NonPublic)
        If browserField Is Nothing = False Then
            Dim grid As PropertyGrid = CType(browserField.GetValue(form), PropertyGrid)
            If grid Is Nothing = False Then
                grid.HelpVisible = True
            End If
        End If
        Return form
    End Function

    Protected Overrides Function CanSelectMultipleInstances() As Boolean
        Return True
    End Function

End Class
