''' <summary>
''' Checks the file list view against real files in a fresh temporary folder, which a Finally
''' deletes along with its contents. The first test adds two files and a subfolder to a shown list.
''' It then checks each row's name, size and type text, that every item has an icon, and which
''' selections raise FileSelected. The second test adds files before the form is shown and expects
''' each icon to be present at once.
''' </summary>
Public Class FileListViewTests

    <Fact>
    Public Sub Lists_files_and_folders_with_size_type_and_icon_and_selects_them()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "filelistview-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        ' The 1536-byte file is expected to show as "2 KB", while the 1024-byte file stays in
        ' bytes as "1024 B".
        File.WriteAllBytes(Path.Combine(dir, "notes.txt"), New Byte(1535) {})
        File.WriteAllBytes(Path.Combine(dir, "tiny.dat"), New Byte(1023) {})
        Try
            Using f As New Form, lv As New FileListView
                f.Controls.Add(lv)
                f.Show()
                Dim selected As New List(Of String)
                AddHandler lv.FileSelected, Sub(s, p) selected.Add(p)

                lv.AddFile(New FileInfo(Path.Combine(dir, "notes.txt")))
                lv.AddFile(New FileInfo(Path.Combine(dir, "tiny.dat")))
                lv.AddFile(New DirectoryInfo(Path.Combine(dir, "sub")))
                ' Allows about 200 ms of message processing before the rows are read.
                For i As Integer = 1 To 20
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                Next

                ' Takes the name, size and type columns of row i as text.
                Dim row = Function(i As Integer) lv.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(3).Select(Function(s) s.Text).ToArray()
                Assert.Equal({"notes.txt", "2 KB", "TXT File"}, row(0))
                Assert.Equal({"tiny.dat", "1024 B", "DAT File"}, row(1))
                Assert.Equal({"sub", "", "File folder"}, row(2))
                Assert.All(lv.Items.Cast(Of ListViewItem), Sub(it) Assert.True(it.ImageIndex > -1))

                lv.SelectedIndex = 0
                Assert.Equal(Path.Combine(dir, "notes.txt"), lv.SelectedItem.Path)
                ' A folder becomes the selected item without raising FileSelected.
                lv.SelectedIndex = 2
                Assert.Equal(Path.Combine(dir, "sub"), lv.SelectedItem.Path)
                Assert.Equal({Path.Combine(dir, "notes.txt")}, selected.ToArray())
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub Files_added_before_the_handle_exists_get_their_icons_on_the_adding_thread()
        ' A form that fills the list in its constructor, before any handle exists.
        Dim dir As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "filelistview-" & Guid.NewGuid().ToString("N")))
        For i As Integer = 1 To 20
            File.WriteAllText(Path.Combine(dir.FullName, i & ".txt"), "")
        Next
        Try
            Using f As New Form, lv As New FileListView
                f.Controls.Add(lv)
                For Each fi As FileInfo In dir.GetFiles()
                    lv.AddFile(fi)
                    ' Checked right after each add, while the form has not been shown, so the icon
                    ' must be set before any handle exists.
                    Assert.True(lv.Items(lv.Items.Count - 1).ImageIndex > -1, fi.Name)
                Next
                f.Show()
                Assert.Equal(20, lv.Items.Count)
            End Using
        Finally
            dir.Delete(True)
        End Try
    End Sub
End Class
