' Stand-in for Office's command bars (Microsoft.Office.Core), which are not on this machine. Bars
' and controls are kept in lists; every change raises CommandBars.Changed so that the host stand-in
' can draw them again, and Execute raises a button's Click as a click on it does.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
    End Enum

    Public Class CommandBars
        Implements IEnumerable

        Private ReadOnly lstBars As New List(Of CommandBar)

        Public Event Changed()

        Friend Sub OnChanged()
            RaiseEvent Changed()
        End Sub

        ''' <summary>The first bar added as a menu bar.</summary>
        Public ReadOnly Property ActiveMenuBar As CommandBar
            Get
                Return lstBars.Find(Function(objBar) objBar.IsMenuBar)
            End Get
        End Property

        ''' <summary>
        ''' Position and Temporary are ignored in this stub, while Office docks the bar at Position
        ''' and drops a temporary bar when the application closes.
        ''' </summary>
        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = MsoBarPosition.msoBarTop, Optional ByVal MenuBar As Object = False, Optional ByVal Temporary As Object = False) As CommandBar
            Dim objBar As New CommandBar(Me, CStr(Name), CBool(MenuBar))
            lstBars.Add(objBar)
            OnChanged()
            Return objBar
        End Function

        Friend Sub Remove(ByVal Bar As CommandBar)
            If lstBars.Remove(Bar) Then OnChanged()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstBars.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                ' A name that matches no bar gives Nothing in this stub, where Office raises an
                ' error.
                If TypeOf Index Is String Then Return lstBars.Find(Function(objBar) objBar.Name = CStr(Index))
                Return lstBars(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of CommandBar)(lstBars).GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Private ReadOnly objBars As CommandBars
        Private blnVisible As Boolean = True

        Public ReadOnly Name As String
        Public ReadOnly IsMenuBar As Boolean
        Public ReadOnly Controls As CommandBarControls

        Friend Sub New(ByVal Bars As CommandBars, ByVal NameIn As String, ByVal MenuBar As Boolean)
            objBars = Bars
            Name = NameIn
            IsMenuBar = MenuBar
            Controls = New CommandBarControls(Bars)
        End Sub

        Public Property Visible As Boolean
            Get
                Return blnVisible
            End Get
            Set(ByVal value As Boolean)
                blnVisible = value
                objBars.OnChanged()
            End Set
        End Property

        Public Sub Delete()
            objBars.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly objBars As CommandBars
        Private ReadOnly lstControls As New List(Of CommandBarControl)

        Friend Sub New(ByVal Bars As CommandBars)
            objBars = Bars
        End Sub

        ''' <summary>Before is the 1-based position the new control takes; without it the control goes last.</summary>
        Public Function Add(Optional ByVal ControlType As Object = MsoControlType.msoControlButton, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = False) As CommandBarControl
            Dim objControl As CommandBarControl
            ' Any type other than msoControlPopup becomes a button here, and Id, Parameter and
            ' Temporary are ignored, whereas Office creates the requested control type and copies
            ' a built-in control for a given Id.
            If CType(ControlType, MsoControlType) = MsoControlType.msoControlPopup Then
                objControl = New CommandBarPopup(Me, objBars)
            Else
                objControl = New CommandBarButton(Me, objBars)
            End If
            If Before Is Nothing Then
                lstControls.Add(objControl)
            Else
                lstControls.Insert(Math.Min(CInt(Before) - 1, lstControls.Count), objControl)
            End If
            objBars.OnChanged()
            Return objControl
        End Function

        Friend Sub Remove(ByVal Control As CommandBarControl)
            If lstControls.Remove(Control) Then objBars.OnChanged()
        End Sub

        Friend Function IndexOf(ByVal Control As CommandBarControl) As Integer
            Return lstControls.IndexOf(Control) + 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return lstControls.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                Return lstControls(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of CommandBarControl)(lstControls).GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Private ReadOnly objParent As CommandBarControls
        Protected ReadOnly Bars As CommandBars
        Private strCaption As String = ""

        Public Tag As String = ""
        Public Enabled As Boolean = True
        Public Visible As Boolean = True

        Friend Sub New(ByVal ParentIn As CommandBarControls, ByVal BarsIn As CommandBars)
            objParent = ParentIn
            Bars = BarsIn
        End Sub

        Public Property Caption As String
            Get
                Return strCaption
            End Get
            Set(ByVal value As String)
                strCaption = value
                Bars.OnChanged()
            End Set
        End Property

        ''' <summary>The 1-based position in its bar or menu.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return objParent.IndexOf(Me)
            End Get
        End Property

        Public Sub Delete()
            objParent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Public ReadOnly Controls As CommandBarControls

        Friend Sub New(ByVal ParentIn As CommandBarControls, ByVal BarsIn As CommandBars)
            MyBase.New(ParentIn, BarsIn)
            Controls = New CommandBarControls(BarsIn)
        End Sub
    End Class

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    Public Class CommandBarButton
        Inherits CommandBarControl

        Private intFaceId As Integer

        Public Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic

        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        Friend Sub New(ByVal ParentIn As CommandBarControls, ByVal BarsIn As CommandBars)
            MyBase.New(ParentIn, BarsIn)
        End Sub

        Public Property FaceId As Integer
            Get
                Return intFaceId
            End Get
            Set(ByVal value As Integer)
                intFaceId = value
                Bars.OnChanged()
            End Set
        End Property

        ''' <summary>Clicks the button.</summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

End Namespace
