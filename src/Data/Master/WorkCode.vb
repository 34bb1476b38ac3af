' Holds a work code entry as three strings, the code, its name and a description, each stored and
' returned unchanged.
Imports System

Namespace Data.Master

    Public Class WorkCode

#Region "Private Members"

        Private mWorkCode As String
        Private mWorkCodeName As String
        Private mDescription As String

#End Region

#Region "Public Property"

        ''' <summary>
        ''' The property shares the class's name, so inside this class an unqualified WorkCode
        ''' refers to the property; name the type by its full path there.
        ''' </summary>
        Public Property WorkCode() As String
            Get
                Return mWorkCode
            End Get
            Set(ByVal Value As String)
                mWorkCode = Value
            End Set
        End Property

        Public Property WorkCodeName() As String
            Get
                Return mWorkCodeName
            End Get
            Set(ByVal Value As String)
                mWorkCodeName = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal Value As String)
                mDescription = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
