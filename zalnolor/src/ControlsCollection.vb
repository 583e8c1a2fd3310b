Option Explicit On
Option Strict On

''' <summary>
''' Wraps a VBA.Collection so For Each works on it. Add takes no key, so the same control can be
''' added twice, and items keep insertion order.
''' </summary>
Friend Class ControlsCollection
    Implements System.Collections.IEnumerable

    'local variable to hold collection
    Private mcolControls As VBA.Collection

    Public ReadOnly Property Items() As VBA.Collection
        Get
            Return mcolControls
        End Get
    End Property


    Public ReadOnly Property Count() As Integer
        Get
            'used when retrieving the number of elements in the
            'collection. Syntax: Debug.Print x.Count
            Count = mcolControls.Count
        End Get
    End Property

    Public Sub Add(ByRef TheControl As Object)
        mcolControls.Add(TheControl)
    End Sub

    Private Sub Class_Initialize_Renamed()
        'creates the collection when this class is created
        mcolControls = New VBA.Collection
    End Sub

    Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'destroys collection when this class is terminated
        mcolControls = Nothing
    End Sub

    ''' <summary>
    ''' Only drops the collection reference; nothing held in it is released here.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub


    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mcolControls.GetEnumerator()
    End Function


End Class
