' Stand-in for Infragistics.Win: appearances, defaultable booleans and the draw-filter interface.
' Drawing is left to the standard Windows Forms controls, so a draw filter is accepted and never
' called.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    <Flags()> Public Enum DrawPhase
        None = 0
        BeforeDrawFocus = &H1000
        AfterDrawFocus = &H2000
    End Enum

    Public Structure UIElementDrawParams
    End Structure

    Public Interface IUIElementDrawFilter
        Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean
        Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase
    End Interface

    Public Class Appearance
        Implements ICloneable

        Public Property Image() As Object

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

End Namespace
