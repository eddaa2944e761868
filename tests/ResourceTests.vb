Imports LORVAVEX.EVRERA.Controls
Imports LORVAVEX.EVRERA.Forms

Public Class ResourceTests
    <Fact>
    Public Sub ToolbarAndViewerLoadTheirResources()
        Using toolbar As New CTRL_TOOLHERRAMIENTAS()
            ' The toolbar's image list must hold ten images, and the last one, index 9, must be 36
            ' by 36 pixels.
            Assert.Equal(10, toolbar.imgTool.Images.Count)
            Assert.Equal(New Drawing.Size(36, 36), toolbar.imgTool.Images(9).Size)
        End Using
        Using viewer As New mensajes_visor()
            Assert.NotNull(viewer.Icon)
        End Using
    End Sub
End Class
