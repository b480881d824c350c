Imports System.Runtime.CompilerServices
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core

    Public Module ControlExtensions

        '''<summary>
        '''Every control of type T below parent, at any depth.
        '''</summary>
        <Extension()>
        Public Function GetAllControlsByType(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
            Dim found As New List(Of T)
            For Each child As Control In parent.Controls
                If TypeOf child Is T Then found.Add(DirectCast(child, T))
                ' Every child is searched whether it matched or not, so a T nested inside another
                ' control is still found; each match comes before its own descendants, in Controls
                ' order.
                found.AddRange(child.GetAllControlsByType(Of T)())
            Next
            Return found
        End Function

    End Module

End Namespace
