Namespace My
    ''' <summary>
    ''' The files that setup unpacks, embedded in the executable under their item names.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Returns Nothing when the executing assembly has no resource of exactly this name, else
        ''' all of its bytes.
        ''' </summary>
        Friend Function GetItem(ByVal strItemName As String) As Byte()
            Using stream As IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(strItemName)
                If stream Is Nothing Then Return Nothing
                ' VB arrays take an upper bound, so Length - 1 sizes the array to Length bytes,
                ' and an empty resource gives an empty array.
                Dim data(CInt(stream.Length) - 1) As Byte
                stream.Read(data, 0, data.Length)
                Return data
            End Using
        End Function

        Friend Function GetItemString(ByVal strItemName As String) As String
            Dim data As Byte() = GetItem(strItemName)
            ' A missing item stays Nothing instead of becoming an empty string.
            If data Is Nothing Then Return Nothing
            Return Text.Encoding.UTF8.GetString(data)
        End Function
    End Module
End Namespace
