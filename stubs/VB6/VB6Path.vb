' Stand-in for VB6's compatibility library, which can't be had: GetPath alone.
Public Module VB6Path
    ' The running program's folder, without a closing separator, as VB6's App.Path gives it.
    Public Function GetPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
    End Function
End Module
