' Plain stand-in for the CAD host's Autodesk.Revit.DB (the host program is not rebuilt): a document
' holding the elements its creator puts in, found by their integer id.
Namespace Autodesk.Revit.DB
    Public Class ElementId
        Public ReadOnly IntegerValue As Integer

        Public Sub New(ByVal id As Integer)
            IntegerValue = id
        End Sub
    End Class

    Public Class Element
    End Class

    ''' <summary>
    ''' A family type.
    ''' </summary>
    Public Class FamilySymbol
        Inherits Element
    End Class

    Public Class Document
        Private ReadOnly elements As New Dictionary(Of Integer, Element)

        Public Sub AddElement(ByVal id As ElementId, ByVal elem As Element)
            elements(id.IntegerValue) = elem
        End Sub

        ''' <summary>
        ''' Nothing when the document holds no element of that id.
        ''' </summary>
        Public Function GetElement(ByVal id As ElementId) As Element
            Dim elem As Element = Nothing
            elements.TryGetValue(id.IntegerValue, elem)
            Return elem
        End Function
    End Class
End Namespace
