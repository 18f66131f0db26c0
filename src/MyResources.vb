Namespace My.Resources
    ''' <summary>
    ''' The project's own resources. PayModes is a blank placeholder picture.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property PayModes() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(1, 1)
            End Get
        End Property
    End Module
End Namespace
