' Restricts a select query to rows whose latitude and longitude columns fall inside a rectangle
' around a destination point. The constructor computes the rectangle once and stores it as four
' AND-ed column comparisons. SQL generation and XML serialization are both handed to that compound
' filter, so their output is exactly the compound filter's.
Imports System.Xml

Namespace Data

''' <summary>
''' This class represents a GeoFilter filter that can be used to filter rows 
''' for a select query.
''' </summary>
<Serializable()> _
Public Class GeoFilter
    Inherits BaseFilter
#Region "Constructors"
    ''' <summary>
    ''' Built once in the constructor and never replaced; ToSql and SerializeToXml both depend on it
    ''' being set.
    ''' </summary>
    Dim boundingFilter As CompoundFilter
    Public Sub New(ByVal latitudeColumm As BaseColumn, _
              ByVal longitudeColumn As BaseColumn, _
              ByVal destLatitude As Double, _
              ByVal destLongitude As Double, _
              ByVal radius As Double)
        Dim maxLat, minLat, maxLon, minLon, R, PI As Double
        ' PI holds the degrees-to-radians factor, not pi itself. The radius argument must be in
        ' the same unit as R.
        R = 6371 ' Radius of Earth
        PI = Math.PI / 180.0
        ' The longitude half-width grows as 1/cos(latitude). For radius 10 it is about 0.0899
        ' degrees at latitude 0 and about 0.1799 degrees at latitude 60.
        maxLon = destLongitude + (radius / (R * Math.Cos(destLatitude * PI))) * (180.0 / Math.PI)
        minLon = destLongitude - (radius / (R * Math.Cos(destLatitude * PI))) * (180.0 / Math.PI)

        ' The latitude half-width does not depend on position: radius 10 gives about 0.0899
        ' degrees on each side of destLatitude.
        maxLat = destLatitude + (radius / R) * (180.0 / Math.PI)
        minLat = destLatitude - (radius / R) * (180.0 / Math.PI)

        Dim latFilterMin As ColumnValueFilter = Nothing
        Dim latFilterMax As ColumnValueFilter = Nothing
        Dim longFilterMin As ColumnValueFilter = Nothing
        Dim longFilterMax As ColumnValueFilter = Nothing

        boundingFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator)
        ' Bounds are inclusive on both sides and are passed as text produced by Double.ToString.
        longFilterMax = New ColumnValueFilter(longitudeColumn, maxLon.ToString, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, False)
        longFilterMin = New ColumnValueFilter(longitudeColumn, minLon.ToString, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, False)
        latFilterMax = New ColumnValueFilter(latitudeColumm, maxLat.ToString, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, False)
        latFilterMin = New ColumnValueFilter(latitudeColumm, minLat.ToString, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, False)

        boundingFilter.AddFilter(longFilterMax)
        boundingFilter.AddFilter(longFilterMin)
        boundingFilter.AddFilter(latFilterMax)
        boundingFilter.AddFilter(latFilterMin)
    End Sub
#End Region

#Region "Helpers"


    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
        Return boundingFilter.ToSql(generationArgs, joinList)
    End Function


    Protected Friend Overrides Function Resolve() As BaseFilter
        Return Me
    End Function

    Protected Friend Overrides Function IsResolved() As Boolean
        Return True
    End Function

    Protected Friend Overrides Function IsFilterForTable(table As TableDefinition) As Boolean
        Return True
    End Function


    Public Overrides Function SerializeToXml(name As String) As XmlElement
        Return boundingFilter.SerializeToXml(name)
    End Function


    Protected Friend Overrides Sub SetTableAlias(tableALias As String)

    End Sub
#End Region
End Class
End Namespace
