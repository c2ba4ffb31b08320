''' <summary>
''' A new example scene for each test; what a test leaves open is closed after it.
''' </summary>
Public MustInherit Class SceneFixture

    Protected m_cScene As ExampleScene

    <SetUp>
    Public Sub NewScene()
        m_cScene = New ExampleScene
    End Sub

    <TearDown>
    Public Sub CloseScene()
        If StatusDialog() IsNot Nothing Then StatusDialog().Close()
        Utils.EvaluateOverlapping = False
        m_cScene.App.MainWindow.Dispose()
    End Sub

End Class
