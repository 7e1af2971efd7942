Public Module WIndowsFormsControlHelper


    Public Sub CaptureScreen(ctrl As Control, id As String, baseNameFile As String)

        Dim pathFile As String = String.Empty

        Dim oldbackcolor As Color = ctrl.BackColor

        ' DrawToBitmap captures a white background, which is first repainted and then flushed
        ' through the message queue.
        ctrl.BackColor = Color.White
        ctrl.Refresh()
        Application.DoEvents()

        ' Ensures the temp folder exists.
        FileHelper.TesterCreerChemin(DorvoTor.PathRepertoireTemp)

        ' A base of "graphe" with id "7" gives graphe7_1.png in the temp folder.
        pathFile = $"{DorvoTor.PathRepertoireTemp}{baseNameFile}{id}_1.png"

        Using objBMP As New Bitmap(ctrl.Width, ctrl.Height)

            ctrl.DrawToBitmap(objBMP, New Rectangle(0, 0, ctrl.Width, ctrl.Height))

            ' On sauvegarde l'image
            If IO.File.Exists(pathFile) Then
                Try
                    IO.File.Delete(pathFile)
                Catch ex As IO.IOException
                    ' If the old file is locked, the next number after the highest suffix is
                    ' appended. With graphe7_1_3.png present, the name becomes graphe7_1_4.png.
                    Dim numeroOrdre As Integer = ObtenirDernierNumeroOrdre(DorvoTor.PathRepertoireTemp, baseNameFile & id & "*") + 1
                    pathFile = pathFile.Replace(".png", $"_{numeroOrdre}.png")
                End Try
            End If

            objBMP.Save(pathFile, System.Drawing.Imaging.ImageFormat.Png)

        End Using

        ' Restores the caller's color.
        ctrl.BackColor = oldbackcolor
        ctrl.Refresh()
        Application.DoEvents()

    End Sub


End Module
