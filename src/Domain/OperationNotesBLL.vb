Namespace Cylaza.Mediware.CAS.Domain
    Public Class OperationNotesBLL

        ''' <summary>
        ''' Returns the description and file name of each image of one operation note, in id order.
        ''' </summary>
        Public Function GetSavedImages(ByVal otnoteCode As Integer, ByVal imageType As Integer) As DataTable
            Return Query("SELECT phy_desc, filename FROM operation_note_images WHERE otnote_code = @p0 ORDER BY id", otnoteCode)
        End Function

    End Class
End Namespace
