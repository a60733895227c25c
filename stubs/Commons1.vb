' Stand-in for the maker's commons library JTBW_AutoCAD.Commons1, which can't be had here: shortcuts to the
' host's active drawing, with only the members that LayerTools calls.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Namespace JTBW_AutoCAD

    Public Module Commons1

        ''' <summary>
        ''' The product code that the plug-in activated.
        ''' </summary>
        Public ActiveProductCode As String

        Public Sub Activate(productCode As String)
            ActiveProductCode = productCode
        End Sub

        Public Function ThisDocument() As Document
            Return Application.DocumentManager.MdiActiveDocument
        End Function

        Public Function ThisDatabase() As Database
            Return ThisDocument()?.Database
        End Function

        Public Function ThisEditor() As Editor
            Return ThisDocument()?.Editor
        End Function

        ''' <summary>
        ''' Starts a transaction on the given drawing, or on the active one; Nothing when there is no drawing.
        ''' </summary>
        Public Function NewTrans(Optional database As Database = Nothing) As Transaction
            If database Is Nothing Then database = ThisDatabase()
            Return database?.TransactionManager.StartTransaction()
        End Function

    End Module

End Namespace
