Imports System.Reflection
Imports System.Windows.Forms

' Dropping onto the list: the drop data as Mono's X11 layer hands over a file manager's drop
' (the file drop list as a string array).
Partial Public Class PrireDorTests
    <Fact>
    Public Sub Drop_OfAFolderAndAFile_ListsBoth()
        Dim strDir = NewFolder()
        Dim listDrop = {Path.Combine(strDir, "sub"), Path.Combine(strDir, "a.bin")}
        Using frm As New PrireDor.frmCrypt
            Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, listDrop), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            GetType(PrireDor.frmCrypt).GetMethod("LvwDateien_DragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {frm, e})
            Assert.Equal(listDrop, Ctl(Of ListView)(frm, "lvwDateien").Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        End Using
    End Sub
End Class
