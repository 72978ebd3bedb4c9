' Stand-in for Office's command bars (Microsoft.Office.Core), which can't be had here: toolbars
' kept by name, each with its buttons; Execute clicks a button as a user would.
Namespace Microsoft.Office.Core

    ''' <summary>
    ''' Imitates Office command bars: CommandBars keys toolbars by name, each holds its buttons, and
    ''' Execute raises a button's Click.
    ''' </summary>
    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoBarType
        msoBarTypeNormal = 0
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, CommandBar)

        Public Overloads Function Add(Optional ByVal Name As String = "", Optional ByVal Position As MsoBarPosition = MsoBarPosition.msoBarTop,
                                      Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar(Name, Position)
            Add(bar)
            Return bar
        End Function

        Protected Overrides Function GetKeyForItem(ByVal item As CommandBar) As String
            Return item.Name
        End Function
    End Class

    Public Class CommandBar
        Public ReadOnly Name As String
        Public ReadOnly Position As MsoBarPosition
        Public Visible As Boolean
        Public ReadOnly Controls As New CommandBarControls

        Friend Sub New(ByVal name As String, ByVal position As MsoBarPosition)
            Me.Name = name
            Me.Position = position
        End Sub
    End Class

    Public Class CommandBarControls
        Inherits System.Collections.ObjectModel.Collection(Of CommandBarButton)

        Public Overloads Function Add(Optional ByVal Type As MsoControlType = MsoControlType.msoControlButton, Optional ByVal Id As Object = Nothing,
                                      Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing,
                                      Optional ByVal Temporary As Object = Nothing) As CommandBarButton
            ' Type and the other arguments are ignored: every control is a CommandBarButton,
            ' unlike Office, which creates the given type.
            Dim button As New CommandBarButton
            Add(button)
            Return button
        End Function
    End Class

    Public Class CommandBarButton
        Public Style As MsoButtonStyle
        Public Caption As String
        Public TooltipText As String

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

End Namespace
