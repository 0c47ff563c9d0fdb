' Starts the app in a single Frame that shows MainPage, and adds an About entry to the settings
' pane that opens a popup holding AboutControl. OnLaunched calls SettingsLoad, which hooks
' onCommandsRequested to the current view's SettingsPane. When the pane asks for commands, that
' handler adds the About command, and its callback onSettingsCommand routes by Id to ShowAbout.
' Suspension takes a deferral and completes it at once.
Imports Windows.ApplicationModel
Imports Windows.ApplicationModel.Activation
Imports Windows.Foundation
Imports Windows.UI.ApplicationSettings
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls

''' <summary>
''' アプリケーション固有の動作を補完する既定の Application クラス。
''' </summary>
Public NotInheritable Class App
    Inherits Application

    ''' <summary>
    ''' Used both as the SettingsCommand Id and as the key matched in onSettingsCommand, so the two
    ''' uses must stay equal.
    ''' </summary>
    Private Const SID_About As String = "About"
    Private Const SLB_About As String = "このアプリについて"

    ''' <summary>
    ''' アプリケーションがエンド ユーザーによって通常に起動されたときに呼び出されます。
    ''' 他のエントリ ポイントは、アプリケーションが特定のファイルを開くために
    ''' 起動されたときなどに使用されます。
    ''' </summary>
    ''' <param name="args">起動要求とプロセスの詳細を表示します。</param>
    Protected Overrides Sub OnLaunched(args As Windows.ApplicationModel.Activation.LaunchActivatedEventArgs)
        Dim rootFrame As Frame = DirectCast(Window.Current.Content, Frame)

        ' Runs on every launch, so each call adds another CommandsRequested handler; the Count
        ' check in onCommandsRequested keeps repeated handlers from adding a second About entry.
        SettingsLoad()


        ' ウィンドウに既にコンテンツが表示されている場合は、アプリケーションの初期化を繰り返さずに、
        ' ウィンドウがアクティブであることだけを確認してください
        If rootFrame Is Nothing Then
            ' ナビゲーション コンテキストとして動作するフレームを作成し、状態を復元します
            rootFrame = New Frame()

            If args.PreviousExecutionState = ApplicationExecutionState.Terminated Then
                '前回終了した時に状態を復元します
            End If
            ' フレームを現在のウィンドウに配置します
            Window.Current.Content = rootFrame
        End If

        ' Navigation is skipped when the frame already holds a page, so a relaunch keeps the
        ' current MainPage and its state.
        If rootFrame.Content Is Nothing Then
            ' ナビゲーション スタックが復元されない場合、最初のページに移動します。
            ' 必要な情報を、ナビゲーション パラメーターとして渡して新しいページを構成します
            If Not rootFrame.Navigate(GetType(MainPage), args.Arguments) Then
                Throw New System.Exception("Failed to create initial page")
            End If
        End If

        ' 現在のウィンドウがアクティブであることを確認します
        Window.Current.Activate()
    End Sub

    ''' <summary>
    ''' アプリケーションの実行が中断されたときに呼び出されます。
    ''' アプリケーションの状態は、アプリケーションの終了または再起動で影響を
    ''' 受けず、メモリの内容を未加工のままにしておくかのように保存されます。
    ''' </summary>
    ''' <param name="sender">中断要求の発生元。</param>
    ''' <param name="e">中断要求の詳細。</param>
    Private Sub OnSuspending(sender As Object, e As SuspendingEventArgs) Handles Me.Suspending
        ' The deferral is completed right away with no state saved in between, so suspension is
        ' not held back.
        Dim deferral = e.SuspendingOperation.GetDeferral()
        deferral.Complete()
    End Sub

    Public Sub SettingsLoad()
        Dim mySettingsPane As SettingsPane = SettingsPane.GetForCurrentView

        ' SettingsPane.CommandsRequestedのイベントハンドラを登録します
        AddHandler mySettingsPane.CommandsRequested, _
            New TypedEventHandler(Of SettingsPane, SettingsPaneCommandsRequestedEventArgs)(AddressOf onCommandsRequested)
    End Sub

    ''' <summary>
    ''' About is added only when the request has no application command yet; if another handler,
    ''' such as MainPage's privacy-policy one, has already added its command, About is left out of
    ''' that request.
    ''' </summary>
    Private Sub onCommandsRequested(mySettingsPane As SettingsPane,
                    args As SettingsPaneCommandsRequestedEventArgs)

        ' 「All」SettingsCommandの場合Countの値は1
        ' Application以外のSettingsCommandは「All」にも含まれる
        If args.Request.ApplicationCommands.Count = 0 Then

            ' コールバック関数を登録しSettingsCommandインスタンスを生成します
            Dim handler As New UICommandInvokedHandler(AddressOf onSettingsCommand)

            Dim settingsCommand As New SettingsCommand(SID_About,
                               SLB_About, handler)
            ' SettingsCommandインスタンスをコレクション（Command）に追加します
            args.Request.ApplicationCommands.Add(settingsCommand)
        End If
    End Sub

    Private Sub onSettingsCommand(ByVal command As IUICommand)
        Dim settingsCommand As SettingsCommand = DirectCast(command, SettingsCommand)

        Dim cmdId As String = settingsCommand.Id.ToString()
        Select Case cmdId
            Case SID_About : ShowAbout()
            Case Else
                Return
        End Select
    End Sub
    ''' <summary>
    ''' Builds a popup 346 pixels wide and as tall as the window, holding an AboutControl of the
    ''' same size, and sets its Canvas.Left to the window width minus 346, e.g. 1366 − 346 = 1020;
    ''' light dismiss lets a tap outside close it.
    ''' </summary>
    Private Sub ShowAbout()
        Dim width As Double = 346
        Dim aboutPopup As New Primitives.Popup()
        aboutPopup.IsLightDismissEnabled = True
        aboutPopup.Width = width
        aboutPopup.Height = Window.Current.Bounds.Height
        Dim myAboutControl As New AboutControl()
        myAboutControl.Width = width
        myAboutControl.Height = Window.Current.Bounds.Height
        aboutPopup.Child = myAboutControl
        aboutPopup.SetValue(Canvas.LeftProperty, Window.Current.Bounds.Width - width)
        aboutPopup.SetValue(Canvas.TopProperty, 0)
        aboutPopup.IsOpen = True
    End Sub
End Class
