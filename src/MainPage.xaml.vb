' Runs a camera page that previews a chosen capture device and saves each shot as a JPEG in a
' PhotoAlbum folder of the Pictures library. Shots appear on the PhotoArea canvas as cards that
' can be dragged, pinch-scaled and rotated, and each card has a delete button. DataShow lists the
' folder and the video capture devices into cameraComboBox; selecting a device starts a
' MediaCapture preview and enables the shutter. shutterButton_Click captures a file, adds a card,
' sets freshShot and calls DataReload, which re-reads the folder and adds a card for the last
' listed file. myFrame overlays the list and privacy-policy pages, and backButton_Click returns
' from them.
Imports System.Linq
Imports Windows.UI.Popups
Imports Windows.UI.Xaml.Media.Imaging

Imports Windows.System
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Media
Imports Windows.Media
Imports Windows.Media.Capture
Imports Windows.Media.MediaProperties
Imports Windows.Storage
Imports Windows.Storage.Pickers
Imports Windows.UI.ApplicationSettings
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Controls.Primitives
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Navigation
Imports Windows.Foundation
Imports Windows.Foundation.Collections
Imports Windows.Devices.Enumeration
Imports Windows.Graphics.Imaging
Imports Windows.Storage.Streams

Public NotInheritable Class MainPage
    Inherits Page

    Dim myIndex As Integer
    Dim myPictureFiles As IReadOnlyList(Of IStorageFile)
    Dim myMediaCapture As MediaCapture
    Dim Index As Integer
    Dim saveBmp As BitmapImage
    Private myLatitude As String
    Private myLongitude As String
    Dim canvasZIndex As Integer = 0     'Canvas Z-Index
    ''' <summary>
    ''' Set by DataShow; cameraComboBox's SelectedIndex is used as an index into it, so the combo
    ''' items must stay in this collection's order.
    ''' </summary>
    Dim myCamera As DeviceInformationCollection
    Dim mySetting As SettingsPane
    Dim saveImageFileName As String
    Dim freshShot As Boolean = False
    ''' <summary>
    ''' Stays -1 until cameraComboBox_SelectionChanged runs; DataReload adds a fresh-shot card only
    ''' when it holds another value.
    ''' </summary>
    Dim cameraNo As Integer = -1



    Public Sub New()
        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on each navigation to this page, so the CommandsRequested handler can be added more
    ''' than once; the Id check in mySetting_CommandsRequested stops duplicate entries.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
        mySetting = SettingsPane.GetForCurrentView
        AddHandler Me.mySetting.CommandsRequested, AddressOf mySetting_CommandsRequested

        DataShow()

        MyBase.OnNavigatedTo(e)

    End Sub


    ''' <summary>
    ''' The command's Id and label are the same string, and the Where filter compares that Id with
    ''' the commands already in the request. Invoking the command shows myFrame over the page and
    ''' navigates it to privacyPolicyPage; backButton_Click hides the frame again.
    ''' </summary>
    Private Sub mySetting_CommandsRequested(sender As SettingsPane, e As SettingsPaneCommandsRequestedEventArgs)
        '設定呼び出し(プライバシーポリシー)
        Dim privacyCommand As New SettingsCommand("プライバシーポリシー", "プライバシーポリシー", Sub(command)
                                                                                              Me.myFrame.Visibility = Visibility.Visible
                                                                                              myFrame.Navigate(GetType(privacyPolicyPage))
                                                                                          End Sub)
        If e.Request.ApplicationCommands.Where(Function(x) x.Id = privacyCommand.Id).Count = 0 Then
            e.Request.ApplicationCommands.Add(privacyCommand)
        End If
    End Sub


    ''' <summary>
    ''' Restores what ichiranButton_Click hid and collapses the frame. It then calls DataShow, so
    ''' the camera list, combo selection and list-button state are rebuilt after the list page may
    ''' have deleted files.
    ''' </summary>
    Private Sub backButton_Click(sender As Object, e As RoutedEventArgs) Handles backButton.Click
        PhotoArea.Visibility = Visibility.Visible              'デバイス一覧表示
        cameraComboBox.Visibility = Visibility.Visible         'デバイス選択コンボボックス
        AppBar1.Visibility = Visibility.Visible                'アプリケーションバーボタン

        AppBar1.IsEnabled = True                               'アプリケーションバー
        Me.myFrame.Visibility = Visibility.Collapsed
        DataShow()

    End Sub

    ''' <summary>
    ''' Hides the canvas, combo box and app bar while DataIchiranShowPage is shown in myFrame;
    ''' backButton_Click restores them.
    ''' </summary>
    Private Sub ichiranButton_Click(sender As Object, e As RoutedEventArgs) Handles ichiranButton.Click
        PhotoArea.Visibility = Visibility.Collapsed      'デバイス一覧表示
        cameraComboBox.Visibility = Visibility.Collapsed 'デバイス選択コンボボックス
        Me.myFrame.Visibility = Visibility.Visible
        AppBar1.Visibility = Visibility.Collapsed        'アプリケーションバーボタン
        myFrame.Navigate(GetType(DataIchiranShowPage))

    End Sub

    ''' <summary>
    ''' OpenIfExists makes the first call create PhotoAlbum and later calls reuse it. Any exception
    ''' in the block, whether from the folder, the device query or the combo box, ends in ErrorShow.
    ''' </summary>
    Private Async Sub DataShow()
        AppBar1.Visibility = Visibility.Visible
        Try
            Dim myPictureFolder As StorageFolder
            myPictureFolder = Await KnownFolders.PicturesLibrary.CreateFolderAsync("PhotoAlbum", CreationCollisionOption.OpenIfExists)
            ' This local list shadows the myPictureFiles field, so the field is filled only by
            ' DataReload, and the shutter card's delete handler indexes whatever list the latest
            ' reload left there.
            Dim myPictureFiles As IReadOnlyList(Of StorageFile)
            myPictureFiles = Await myPictureFolder.GetFilesAsync

            ' With no saved files, the canvas is emptied and the list button is disabled.
            If myPictureFiles.Count > 0 Then
                ichiranButton.IsEnabled = True
            Else
                PhotoArea.Children.Clear()
                ichiranButton.IsEnabled = False
            End If

            cameraComboBox.Items.Clear()
            myCamera = Await DeviceInformation.FindAllAsync(DeviceClass.VideoCapture)  'カメラデバイス名を取得する
            For myDeviceIndex As Int32 = 0 To myCamera.Count - 1
                Dim Dev As DeviceInformation = myCamera(myDeviceIndex)
                cameraComboBox.Items.Add(Dev.Name)
            Next
            ' Setting index 0 raises SelectionChanged when the index changes, which initializes
            ' capture on the first device.
            cameraComboBox.SelectedIndex = 0

        Catch
            ErrorShow()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the no-camera message for every error passed here, including listing errors from
    ''' DataReload; the shutter is disabled only after the dialog closes, because the disable
    ''' follows the Await.
    ''' </summary>
    Private Async Sub ErrorShow()
        Dim dialog As New MessageDialog("カメラが装備されておりません。")
        Await dialog.ShowAsync()           'エラーメッセージ
        shutterButton.IsEnabled = False

    End Sub


    ''' <summary>
    ''' Each selection builds a new MediaCapture bound to the chosen device's Id and previews it in
    ''' CaptureElement1. cameraNo is stored before initialization, so it holds the index even if
    ''' InitializeAsync fails; on failure the catch exits silently and the shutter button keeps its
    ''' previous state.
    ''' </summary>
    Private Async Sub cameraComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cameraComboBox.SelectionChanged
        'By specifying this ID, I can access the camera device selected in ComboBox in Windows.Media.Capture.MediaCapture class.
        Try
            cameraNo = cameraComboBox.SelectedIndex                     'cmeraとMediaCaptureを結びつけるためにインデックスを保存
            AppBar1.Visibility = Visibility.Visible
            myMediaCapture = New MediaCapture                           'インスタンス化

            Await myMediaCapture.InitializeAsync(New MediaCaptureInitializationSettings() With {.VideoDeviceId = myCamera(cameraComboBox.SelectedIndex).Id})
            CaptureElement1.Source = myMediaCapture
            Await myMediaCapture.StartPreviewAsync
            shutterButton.IsEnabled = True

        Catch
            Exit Sub

        End Try

    End Sub


    ''' <summary>
    ''' Saves one photo, shows it in a card, then hands over to DataReload. The file name has second
    ''' precision, 14 digits plus .jpg, so two shots in the same second get the same name and
    ''' ReplaceExisting overwrites the first file.
    ''' </summary>
    Private Async Sub shutterButton_Click(sender As Object, e As RoutedEventArgs) Handles shutterButton.Click
        Dim myCaptureItem As StorageFile

        Dim PhotoDestinationFolder As StorageFolder
        Dim myImage As Image
        Dim imageProperties As ImageEncodingProperties
        PhotoDestinationFolder = Await KnownFolders.PicturesLibrary.CreateFolderAsync("PhotoAlbum", CreationCollisionOption.OpenIfExists)
        saveImageFileName = DateTime.Now.ToString("yyyyMMddHHmmss") & ".jpg"

        myImage = New Image
        imageProperties = ImageEncodingProperties.CreateJpeg
        myCaptureItem = Await PhotoDestinationFolder.CreateFileAsync(saveImageFileName, CreationCollisionOption.ReplaceExisting)

        Await myMediaCapture.CapturePhotoToStorageFileAsync(imageProperties, myCaptureItem)
        ' Not awaited. The preview stops after each shot and is started again only in
        ' cameraComboBox_SelectionChanged.
        myMediaCapture.StopPreviewAsync()

        Dim myStackPanel = New StackPanel()
        myStackPanel.RenderTransform = New CompositeTransform
        myStackPanel.ManipulationMode = ManipulationModes.All
        ' Deltas accumulate on the card's CompositeTransform. Translations add, scale multiplies
        ' (two pinch deltas of 1.1 give 1.21), rotation adds, and the pivot stays fixed at 320,
        ' 240.
        AddHandler myStackPanel.ManipulationDelta, Sub(mySender, myArgs)
                                                       Dim pictureTransform As CompositeTransform
                                                       pictureTransform = DirectCast(myStackPanel.RenderTransform, CompositeTransform)

                                                       ' 移動
                                                       pictureTransform.TranslateX += myArgs.Delta.Translation.X
                                                       pictureTransform.TranslateY += myArgs.Delta.Translation.Y

                                                       '拡大縮小
                                                       pictureTransform.ScaleX *= myArgs.Delta.Scale
                                                       pictureTransform.ScaleY *= myArgs.Delta.Scale
                                                       pictureTransform.CenterX = 320
                                                       pictureTransform.CenterY = 240

                                                       '回転
                                                       pictureTransform.Rotation += myArgs.Delta.Rotation

                                                       'Z-Index
                                                       myStackPanel.SetValue(Canvas.ZIndexProperty, canvasZIndex)
                                                   End Sub

        Dim bmp As BitmapImage = New BitmapImage
        Await bmp.SetSourceAsync(Await myCaptureItem.OpenReadAsync)
        myImage.Source = bmp

        Dim myButton As New Button
        myButton.Content = "削除"

        ' This card's Tag stays -1; its click handler reads the Tag when clicked and uses it as
        ' the index into myPictureFiles.
        myButton.Tag = -1
        myButton.Foreground = New SolidColorBrush(Windows.UI.Colors.White)

        '[D]イベントハンドラーの処理を記述します。
        '引数は以下の通りです。
        '　delSender:イベントの発生元のオブジェクト。
        '　delArgs:存在しません。
        '　戻り値:なし
        AddHandler myButton.Click, Async Sub(delSender, delArgs)
                                       Dim myDeleteIndex As Integer = CInt(DirectCast(delSender, Button).Tag)

                                       Await myPictureFiles(myDeleteIndex).DeleteAsync

                                       Dim myDeleteDialog As New MessageDialog("削除しました。")
                                       Await myDeleteDialog.ShowAsync

                                       DataReload()
                                   End Sub

        ' Both this card and the fresh-shot card from DataReload are placed at Canvas (10, 10), so
        ' the one added later is drawn over this one until it is dragged.
        myStackPanel.SetValue(Canvas.TopProperty, CDbl(10))
        myStackPanel.SetValue(Canvas.LeftProperty, CDbl(10))

        myStackPanel.Children.Add(myImage)
        myStackPanel.Children.Add(myButton)

        PhotoArea.Children.Add(myStackPanel)

        ' freshShot asks DataReload to add exactly one card for this shot; DataReload sets it back
        ' to False after adding it.
        freshShot = True
        DataReload()

    End Sub


    ''' <summary>
    ''' Re-reads the photo folder into the field, adds the card for a fresh shot when freshShot is
    ''' set, and clears the canvas if the folder is empty.
    ''' </summary>
    Private Async Sub DataReload()

        ' The folder call sits outside the Try, so only errors from listing and loading files
        ' reach ErrorShow.
        Dim myPictureFolder As StorageFolder
        myPictureFolder = Await KnownFolders.PicturesLibrary.CreateFolderAsync("PhotoAlbum", CreationCollisionOption.OpenIfExists)

        Try
            ' The shutter card's delete handler reads this field when clicked, not when
            ' created, so its Tag is looked up against the most recent listing.
            myPictureFiles = Await myPictureFolder.GetFilesAsync

            ' counter starts at Count − 1 and drops by one per file, so it ends at −1 whenever the
            ' loop finishes. It still equals Count − 1 only for an empty folder: 0 files gives −1
            ' = −1 and triggers the clear below, while 3 files compares −1 against 2.
            Dim counter As Int32 = myPictureFiles.Count - 1
            For Each sFile As IStorageFile In myPictureFiles

                Dim myPanel As New StackPanel
                myPanel.RenderTransform = New CompositeTransform
                myPanel.ManipulationMode = ManipulationModes.All
                AddHandler myPanel.ManipulationDelta, Sub(mySender, myArgs)
                                                          Dim pictureTransform As CompositeTransform
                                                          pictureTransform = DirectCast(myPanel.RenderTransform, CompositeTransform)

                                                          ' 移動
                                                          pictureTransform.TranslateX += myArgs.Delta.Translation.X
                                                          pictureTransform.TranslateY += myArgs.Delta.Translation.Y

                                                          '拡大縮小
                                                          pictureTransform.ScaleX *= myArgs.Delta.Scale
                                                          pictureTransform.ScaleY *= myArgs.Delta.Scale
                                                          pictureTransform.CenterX = 320
                                                          pictureTransform.CenterY = 240

                                                          '回転
                                                          pictureTransform.Rotation += myArgs.Delta.Rotation

                                                          'Z-Index
                                                          myPanel.SetValue(Canvas.ZIndexProperty, canvasZIndex)
                                                      End Sub

                Dim mImage As New Image
                Dim bmp As BitmapImage = New BitmapImage
                Await bmp.SetSourceAsync(Await sFile.OpenReadAsync)
                mImage.Source = bmp
                counter -= 1
            Next

            ' A fresh-shot card is added only after a camera was selected and shutterButton_Click
            ' set freshShot. The last file in the listing is taken as that shot; an empty listing
            ' makes the index −1 and throws into the Catch.
            If cameraNo <> -1 AndAlso freshShot = True Then
                Dim myImageArg As Image = New Image
                Dim myFreshFile As IStorageFile = myPictureFiles(myPictureFiles.Count - 1)

                Dim bmp As BitmapImage = New BitmapImage
                Await bmp.SetSourceAsync(Await myFreshFile.OpenReadAsync)
                myImageArg.Source = bmp

                Dim myStackPanel = New StackPanel()

                Dim myButton As New Button
                myButton.Content = "削除"

                ' The Tag is the last index of this listing, e.g. 5 files give 4, and it stays
                ' fixed while later reloads replace myPictureFiles.
                myButton.Tag = myPictureFiles.Count - 1
                myButton.Foreground = New SolidColorBrush(Windows.UI.Colors.White)

                '[D]イベントハンドラーの処理を記述します。
                '引数は以下の通りです。
                '　delSender:イベントの発生元のオブジェクト。
                '　delArgs:存在しません。
                '　戻り値:なし
                AddHandler myButton.Click, Async Sub(delSender, delArgs)
                                               ' This card is built only when the listing had at
                                               ' least one file, so its Tag is at least 0 and this
                                               ' branch enables the list button.
                                               Dim myDeleteIndex As Integer = CInt(DirectCast(delSender, Button).Tag)

                                               If (myDeleteIndex < 0) Then
                                                   ichiranButton.IsEnabled = False
                                               Else
                                                   ichiranButton.IsEnabled = True
                                               End If

                                               ' The card deletes its own file, which a tap before
                                               ' or on the list page may already have removed.
                                               Try
                                                   ' Deletes through the captured file object rather
                                                   ' than through the Tag, so this card removes its own
                                                   ' file even if the listing has changed since.
                                                   Await myFreshFile.DeleteAsync
                                               Catch ex As IO.FileNotFoundException
                                                   Exit Sub
                                               End Try

                                               Dim myDeleteDialog As New MessageDialog("削除しました。")
                                               Await myDeleteDialog.ShowAsync

                                               DataReload()
                                           End Sub

                myStackPanel.SetValue(Canvas.TopProperty, CDbl(10))
                myStackPanel.SetValue(Canvas.LeftProperty, CDbl(10))

                myStackPanel.Children.Add(myImageArg)
                myStackPanel.Children.Add(myButton)

                PhotoArea.Children.Add(myStackPanel)

                ' Cleared only after the card is on the canvas, so an exception earlier leaves it
                ' True and the next reload adds the card instead.
                freshShot = False
            End If

            ' When a delete has emptied the folder, this removes every card from the canvas,
            ' including the ones added by shutterButton_Click.
            If counter = myPictureFiles.Count - 1 Then
                PhotoArea.Children.Clear()
            End If


        Catch
            ErrorShow()
        End Try

    End Sub

End Class
