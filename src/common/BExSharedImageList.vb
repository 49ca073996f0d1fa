Namespace Global.com.sap.bi.et.common

    ''' <summary>
    ''' The images shared by the forms. The art is missing: every image is a blank 16x16 placeholder.
    ''' </summary>
    Public NotInheritable Class BExSharedImageList

        Public Enum BExImage
            bexImgImportantYellow
            bexImgImportantRed
            bexImgImportantBlue
            bexImgImportantGreen
        End Enum

        ''' <summary>Highest image index the forms use.</summary>
        Private Const cLastIndex As Integer = 384

        ''' <summary>The shared 16x16 list, indices 0 to 384.</summary>
        Public Shared ReadOnly SmallImageList As ImageList = CreateSmallImageList()

        Private Shared Function CreateSmallImageList() As ImageList
            Dim lList As New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
            Dim lBlank As New Bitmap(16, 16)
            For lIndex As Integer = 0 To cLastIndex
                lList.Images.Add(lBlank)
            Next
            Return lList
        End Function

        Public Shared Function Image(ByVal iImage As BExImage) As Image
            Return New Bitmap(16, 16)
        End Function

    End Class

End Namespace
