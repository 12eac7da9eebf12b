' Stand-in for DevExpress.Mvvm.UI.Interactivity (DevExpress.Mvvm.v22.1): behaviours attached to an
' element through the Interaction.Behaviors collection.
Imports System.Collections.ObjectModel

Namespace DevExpress.Mvvm.UI.Interactivity

    Public MustInherit Class Behavior
        Inherits DependencyObject

        Private asociado As DependencyObject

        Public ReadOnly Property AssociatedObject As DependencyObject
            Get
                Return asociado
            End Get
        End Property

        ''' <summary>
        ''' Only stores the object; DevExpress's Attach also runs OnAttached, which this stub lacks.
        ''' </summary>
        Public Sub Attach(obj As DependencyObject)
            asociado = obj
        End Sub
    End Class

    Public MustInherit Class Behavior(Of T As DependencyObject)
        Inherits Behavior

        Public Shadows ReadOnly Property AssociatedObject As T
            Get
                Return TryCast(MyBase.AssociatedObject, T)
            End Get
        End Property
    End Class

    ''' <summary>The behaviours of one element; each added behaviour is attached to it.</summary>
    Public Class BehaviorCollection
        Inherits ObservableCollection(Of Behavior)

        Private ReadOnly propietario As DependencyObject

        Public Sub New(owner As DependencyObject)
            propietario = owner
        End Sub

        ''' <summary>
        ''' Removing a behaviour does not detach it here, unlike DevExpress.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As Behavior)
            MyBase.InsertItem(index, item)
            item.Attach(propietario)
        End Sub
    End Class

    Public NotInheritable Class Interaction

        Private Shared ReadOnly BehaviorsProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("BehaviorsInternal", GetType(BehaviorCollection), GetType(Interaction))

        Public Shared Function GetBehaviors(obj As DependencyObject) As BehaviorCollection
            Dim lista = TryCast(obj.GetValue(BehaviorsProperty), BehaviorCollection)
            If lista Is Nothing Then
                lista = New BehaviorCollection(obj)
                obj.SetValue(BehaviorsProperty, lista)
            End If
            Return lista
        End Function
    End Class

End Namespace
