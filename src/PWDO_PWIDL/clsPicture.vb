Namespace Global.PACTwareHelper

    ''' <summary>
    ''' Saves a picture of a device driver (LoadResPicture, format 1 = icon) as an icon file.
    ''' </summary>
    Public Interface clsPicture
        ''' <summary>
        ''' file is the target path and pic a picture object that the class casts to
        ''' stdole.StdPicture.
        ''' </summary>
        Sub SaveOlePicture(ByVal file As String, ByVal pic As Object)
    End Interface

    Public Class clsPictureClass
        Implements clsPicture

        Public Sub SaveOlePicture(ByVal file As String, ByVal pic As Object) Implements clsPicture.SaveOlePicture
            Try
                TraceIn()
                ' FileMode.Create creates the file or overwrites it. The stream is opened before
                ' the cast, so a wrong pic type still leaves an empty file; Using closes the
                ' stream in either case.
                Using stmFile As New System.IO.FileStream(file, System.IO.FileMode.Create)
                    ' The picture's Handle is wrapped as an IntPtr for Icon.FromHandle, and the
                    ' icon is written into the open stream.
                    System.Drawing.Icon.FromHandle(New IntPtr(CType(pic, stdole.StdPicture).Handle)).Save(stmFile)
                End Using
                TraceOut(Nothing)
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Sub
    End Class

End Namespace
