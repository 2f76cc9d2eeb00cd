' Represents one item record with pricing, tax, unit of measure, hierarchy and content fields,
' plus two in-memory flags.
Option Strict On
Option Explicit On

Namespace Items
    Public Class Item
        Public Property id As String
        Public Property timeCreated As Date
        Public Property timeModified As Date
        Public Property isActive As Boolean

        ' Hierarchy
        Public Property parentId As String
        ''' <summary>
        ''' Stored alongside parentId; nothing here checks that the two agree.
        ''' </summary>
        Public Property sublevel As Integer

        ' Validation & Content
        Public Property itemType As Short
        Public Property itemName As String
        Public Property itemDesc As String
        ''' <summary>
        ''' itemPrice and itemPercentage are independent Double values, and nothing here ties either
        ''' one to itemType.
        ''' </summary>
        Public Property itemPrice As Double
        Public Property itemPercentage As Double

        ' Unit of measure
        Public Property umId As String

        ' Taxes
        Public Property taxRate As Double
        Public Property isTaxable As Boolean

        ''' <summary>
        ''' changed and added are plain flags with no logic attached; whatever code edits an Item
        ''' must set them.
        ''' </summary>
        Public Property changed As Boolean
        Public Property added As Boolean
    End Class
End Namespace
