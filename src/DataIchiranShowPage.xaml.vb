' Lists the files in the PhotoAlbum subfolder of the Pictures library as a grid, each panel
' holding a thumbnail, the file name, a "show" button and a "delete" button. The grid is rebuilt
' on every navigation to the page. A delete removes the file found by the button's index, shows a
' message and rebuilds the grid. The grid stays disabled from the start of a delete until a
' rebuild has finished.
Imports Windows.Storage
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media.Imaging

''' <summary>
''' それ自体で使用できる空白ページまたはフレーム内に移動できる空白ページ。
''' </summary>
Public NotInheritable Class DataIchiranShowPage
    Inherits Page

    ' MainPage の写真フォルダーと同じ名前にしておくこと。
    Private Const SubFolderName As String = "PhotoAlbum"

    Protected Overrides Sub OnNavigatedTo(ByVal e As Windows.UI.Xaml.Navigation.NavigationEventArgs)
        DataShow()
    End Sub

    Private Async Sub DataShow()

        Dim filesInfo As IReadOnlyList(Of IStorageFile)
        ' Num counts the panels added so far, so it equals each file's position in filesInfo; for
        ' example, the third file gets 2.
        Dim Num As Integer = 0

        ' ピクチャ ライブラリの下のサブフォルダーを取得し、その中のファイルをリストする。

        Dim myPicturesFolder As StorageFolder = KnownFolders.PicturesLibrary
        Dim myPhotocatchFolder As StorageFolder = Await myPicturesFolder.GetFolderAsync(SubFolderName)

        filesInfo = Await myPhotocatchFolder.GetFilesAsync
        ' Clearing first keeps a rebuild after a delete from stacking new panels after the old
        ' ones.
        GridView1.Items.Clear()
        For Each singleFile In filesInfo

            Dim myImage As New Image
            Dim myBitmapImage As New BitmapImage

            Dim myStackPanel As New StackPanel
            ' The thumbnail is decoded from the file's full read stream and then drawn at 100 by
            ' 100.
            myBitmapImage.SetSource(Await singleFile.OpenReadAsync)

            myImage.Width = 100
            myImage.Height = 100
            myImage.Source = myBitmapImage
            myStackPanel.Children.Add(myImage)

            Dim myTextBox As New TextBlock
            myTextBox.Text = singleFile.Name
            myStackPanel.Children.Add(myTextBox)

            Dim myButtonShow As New Button
            myButtonShow.Width = 50
            myButtonShow.Height = 20
            Dim thickness As New Thickness(2.0)
            myButtonShow.Margin = thickness
            Dim myButtonShowText As New TextBlock
            myButtonShowText.Text = "show"

            myButtonShow.Content = myButtonShowText
            myButtonShow.Tag = Num
            myStackPanel.Children.Add(myButtonShow)

            Dim myButtonDelete As New Button
            myButtonDelete.Width = 50
            myButtonDelete.Height = 20
            myButtonDelete.Margin = thickness
            Dim myButtonDeleteText As New TextBlock
            myButtonDeleteText.Text = "delete"

            myButtonDelete.Content = myButtonDeleteText
            myButtonDelete.Tag = Num
            AddHandler myButtonDelete.Click,
                Async Sub(delSender As Object, delArgs As RoutedEventArgs)
                    ' The Tag indexes the filesInfo list captured by this pass of DataShow, which
                    ' still matches the grid because every delete rebuilds it.
                    Dim fileIndex As Integer = CInt(DirectCast(delSender, Button).Tag)
                    ' No other tap lands until the refresh has rebuilt the grid.
                    GridView1.IsEnabled = False
                    Await filesInfo(fileIndex).DeleteAsync()

                    Dim mDialog As New MessageDialog("削除しました。")
                    Await mDialog.ShowAsync()
                    ' This rereads the folder, so the indexes again match the remaining files.
                    DataShow()
                End Sub
            myStackPanel.Children.Add(myButtonDelete)

            GridView1.Items.Add(myStackPanel)
            Num = Num + 1
        Next
        ' This lifts the lock set by a delete only after every panel has been added.
        GridView1.IsEnabled = True
    End Sub
End Class
