' Describes a guided tour as an ordered list of steps, each a flat set of display and button
' options.
Namespace App.Tours.Hopscotch
    Public Class Tour
        Public Sub New()
            ' Creating the list here means steps is not Nothing after construction, so callers can
            ' Add at once, though the public setter can still replace it.
            steps = New List(Of TourStep)

        End Sub
        Public Property id As String
        Public Property tourRecId As Integer
        Public Property steps As List(Of TourStep)
    End Class


    Public Class TourStep
        Public Property target As String
        Public Property placement As String
        Public Property title As String
        Public Property content As String
        Public Property width As Integer
        Public Property padding As Integer
        Public Property xOffset As Integer
        Public Property yOffset As Integer
        Public Property arrowOffset As Integer
        Public Property delay As Integer
        Public Property zindex As Integer
        ''' <summary>
        ''' Flags left unset stay False and numeric options stay 0, so a step shows no buttons
        ''' unless these are set.
        ''' </summary>
        Public Property showNextButton As Boolean
        Public Property showPrevButton As Boolean
        Public Property showCTAButton As Boolean
        Public Property ctaLabel As String
        ''' <summary>
        ''' Handler and event are stored as strings, so they are referred to by name only.
        ''' </summary>
        Public Property onCTA As String
        Public Property ctaTriggerEvent As String
        Public Property multipage As Boolean
        Public Property showSkip As Boolean
        Public Property fixedElement As Boolean
        Public Property nextOnTargetClick As Boolean
    End Class
End Namespace
