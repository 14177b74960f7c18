' Orders query results by a distance-like value from a fixed destination point, computed in SQL
' from a latitude and a longitude column. The constructor stores the two columns as the only order
' items, latitude first, then marks the object read-only. ToSql reads the columns back by position
' to build the expression. The destination and the direction live in private fields, which Clone,
' Reverse and the XML round trip carry or change. When a serialized or deserialized coordinate
' holds the sentinel value, the current page geolocation is used instead.
Imports System.Xml

Namespace Data

<Serializable()>
Public Class GeoOrderBy
    Inherits OrderBy
#Region "Constructors"
    Public Sub New(ByVal latitudeColumm As BaseColumn, _
                  ByVal longitudeColumn As BaseColumn, _
                  ByVal destLatitude As Double, _
                  ByVal destLongitude As Double, _
                  ByVal orderDirection As OrderByItem.OrderDir)
        ' MyBase.AddColumn is used because this class's own AddColumn and Add overrides throw.
        ' Item 0 must be latitude and item 1 longitude, since ToSql, Clone and DeSerializeFromXml
        ' read them in that order.
        MyBase.New(False, False)
        MyBase.AddColumn(latitudeColumm, orderDirection)
        MyBase.AddColumn(longitudeColumn, orderDirection)

        Me.orderDirection = orderDirection
        Me.destLatitude = destLatitude
        Me.destLongitude = destLongitude
        Me.IsReadOnly = True
    End Sub
    Shared Sub New()
        Try
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only Asc and Desc are swapped; any other value is left as it is. Only the field emitted by
    ''' ToSql changes, not the directions stored on the two order items.
    ''' </summary>
    Public Overrides Sub Reverse()
        If orderDirection = OrderByItem.OrderDir.Asc Then
            orderDirection = OrderByItem.OrderDir.Desc
        ElseIf orderDirection = OrderByItem.OrderDir.Desc Then
            orderDirection = OrderByItem.OrderDir.Asc
        End If
    End Sub

    Dim destLatitude As Double
    Dim destLongitude As Double
    Dim orderDirection As OrderByItem.OrderDir

    Public Const IML_TAG_DEST_LAT As String = "DestLat"
    Public Const IML_TAG_DEST_LON As String = "DestLon"
    Public Const IML_TAG_ORDER_DIR As String = "OrderDir"

    ''' <summary>
    ''' Every add overload throws, so the column list stays fixed at the two entries set by the
    ''' constructor.
    ''' </summary>
    Public Overrides Sub AddColumn(col As BaseColumn, ByVal orderDirection As OrderByItem.OrderDir)
        Throw New Exception("AddColumn not supported for GeoOrderBy.")
    End Sub

    Public Overrides Sub Add(col As BaseColumn, ByVal orderDirection As OrderByItem.OrderDir)
        Throw New Exception("Add not supported for GeoOrderBy.")
    End Sub

    Public Overrides Sub AddColumn(col As BaseColumn, aliasInfo As IdentifierAliasInfo, ByVal orderDirection As OrderByItem.OrderDir)
        Throw New Exception("AddColumn not supported for GeoOrderBy.")
    End Sub

    Public Overrides Sub Add(col As BaseColumn, aliasInfo As IdentifierAliasInfo, ByVal orderDirection As OrderByItem.OrderDir)
        Throw New Exception("Add not supported for GeoOrderBy.")
    End Sub


    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, joinList As TableJoinList) As String
        Dim order0 As OrderByItem = CType(Me.orderColumns(0), OrderByItem)
        Dim order1 As OrderByItem = CType(Me.orderColumns(1), OrderByItem)
        Dim latitude As String = generationArgs.Encoder.Encode(order0.Column, order0.AliasInfo, SqlBuilderColumnOperation.OperationType.None, generationArgs.Adapter)
        Dim longitude As String = generationArgs.Encoder.Encode(order1.Column, order1.AliasInfo, SqlBuilderColumnOperation.OperationType.None, generationArgs.Adapter)
        ' The whole expression is multiplied by this positive factor, which changes magnitudes but
        ' not the order of rows.
        Dim R As Double = 111.19492664455873
        Dim sml As String
        ' The Access branch writes the same expression with Sqr and ^ instead of SQRT and POWER.
        If (generationArgs.Adapter.AdapterMetaData.AdapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Access) Then
            Dim sqlAccess As String = "Sqr((({0} - {1}) * Cos(({2} + {3})* 0.00873))^2 + ({4} - {5})^2) * {6} {7}"
            ' Commas are replaced with dots so that a culture formatting decimals with a comma
            ' still produces a dot-separated number in SQL. The direction enum name is appended as
            ' the sort keyword.
            sml = String.Format(sqlAccess, longitude, destLongitude.ToString().Replace(",", "."), destLatitude.ToString().Replace(",", "."), latitude, latitude, destLatitude.ToString().Replace(",", "."), R.ToString().Replace(",", "."), Me.orderDirection.ToString())
        Else
            ' Placeholders 0 and 1 are the longitude column and the destination longitude, and
            ' their difference is scaled by the cosine of (destination latitude + latitude column)
            ' * 0.00873. Placeholders 4 and 5 are the latitude column and the destination
            ' latitude.
            Dim sqlA As String = "(SQRT(POWER(({0} - {1}) * COS(({2} + {3})* 0.00873),2) + POWER({4} - {5},2)) * {6}) {7}"
            sml = String.Format(sqlA, longitude, destLongitude.ToString().Replace(",", "."), destLatitude.ToString().Replace(",", "."), latitude, latitude, destLatitude.ToString().Replace(",", "."), R.ToString().Replace(",", "."), Me.orderDirection.ToString())
        End If

        Return sml
    End Function


    ''' <summary>
    ''' Returns itself: there is nothing to expand, and all encoding happens in ToSql.
    ''' </summary>
    Protected Friend Overrides Function Resolve(ByVal generationArgs As SqlProvider.SqlGenerationArgs, joinList As TableJoinList) As BaseSqlBuilder
        Return Me
    End Function


    ''' <summary>
    ''' The copy is rebuilt from the two columns alone, so alias information on the order items is
    ''' not carried over.
    ''' </summary>
    Public Overrides Function Clone() As System.Object
        Dim order0 As OrderByItem = CType(Me.orderColumns(0), OrderByItem)
        Dim order1 As OrderByItem = CType(Me.orderColumns(1), OrderByItem)
        Return New GeoOrderBy(order0.Column, order1.Column, Me.destLatitude, Me.destLongitude, Me.orderDirection)
    End Function

    Public Overrides Function SerializeToXml(name As String) As XmlElement
        Dim ordCols As XmlElement
        Dim latCol As XmlElement
        Dim lonCol As XmlElement
        Dim orderDir As XmlElement
        Dim myNode As XmlElement
        myNode = XmlDataObjectDefinition.MakeXmlElementNode(name)
        myNode.SetAttribute(IML_ATTRIBUTE_SELECT_TYPE, SELECT_TYPE_ORDER_BY_COLUMNS)
        ' CStr formats with the current culture, so the text is parsed back with NumberParser
        ' below to check it for the sentinel.
        latCol = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_DEST_LAT, CStr(destLatitude))
        lonCol = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_DEST_LON, CStr(destLongitude))
        orderDir = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_ORDER_DIR, orderDirection.ToString())

        ordCols = XmlDataObjectDefinition.SerializeOrderColumnsToXmlElement(CType(Me.orderColumns.ToArray(GetType(OrderByItem)), OrderByItem()))

        ' -62222 marks an unset coordinate. An empty or sentinel value is replaced by the current
        ' page geolocation before the element is written.
        Dim invalidDouble As Decimal = -62222
        Dim latitude, longitude As Decimal
        latitude = invalidDouble
        longitude = invalidDouble
        ' Any exception here leaves the original latCol and lonCol elements to be appended
        ' unchanged.
        Try
            If Not String.IsNullOrEmpty(latCol.InnerText) Then
                latitude = NumberParser.ParseDecimal(latCol.InnerText)
            End If
            If (latitude = invalidDouble) Then
                latitude = BaseClasses.Web.UI.BasePage.GetGeolocationLatitude()
                latCol = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_DEST_LAT, latitude.ToString())
            End If
            If Not String.IsNullOrEmpty(lonCol.InnerText) Then
                longitude = NumberParser.ParseDecimal(lonCol.InnerText)
            End If
            If (longitude = invalidDouble) Then
                longitude = BaseClasses.Web.UI.BasePage.GetGeolocationLongitude()
                lonCol = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_DEST_LON, longitude.ToString())
            End If
        Catch ex As Exception

        End Try

        myNode.AppendChild(latCol)
        myNode.AppendChild(lonCol)
        myNode.AppendChild(orderDir)
        myNode.AppendChild(ordCols)
        Return myNode
    End Function

    ''' <summary>
    ''' Returns Nothing unless exactly two order columns are found. The first is taken as latitude
    ''' and the second as longitude, matching the constructor's order.
    ''' </summary>
    Public Shared Shadows Function DeSerializeFromXml(ByVal myElementStr As String) As GeoOrderBy
        Dim orderCols As OrderByItem()
        Dim myElement As XmlElement
        Dim latitude As Double
        Dim longitude As Double
        myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
        latitude = CType(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_DEST_LAT), Double)
        longitude = CType(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_DEST_LON), Double)

        ' The direction is parsed from its enum name, ignoring case.
        Dim orderDir As OrderByItem.OrderDir = CType(System.Enum.Parse(GetType(OrderByItem.OrderDir), CType(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_ORDER_DIR), String), True), OrderByItem.OrderDir)
        orderCols = CType(XmlDataObjectDefinition.DeserializeOrderColumnsFromXmlElement(myElement("OrdCols")), OrderByItem())
        If (orderCols.Length <> 2) Then
            Return Nothing
        Else
            Dim firstColumn As BaseColumn = orderCols(0).Column
            Dim secondColumn As BaseColumn = orderCols(1).Column
            Try
                ' This is the same sentinel as in SerializeToXml. If a geolocation lookup throws,
                ' the sentinel values are kept and passed to the constructor.
                Dim invalidDouble As Double = -62222

                If (latitude = invalidDouble) Then
                    latitude = Convert.ToDouble(BaseClasses.Web.UI.BasePage.GetGeolocationLatitude())
                End If
                If (longitude = invalidDouble) Then
                    longitude = Convert.ToDouble(BaseClasses.Web.UI.BasePage.GetGeolocationLongitude())
                End If
            Catch ex As Exception

            End Try
            Return New GeoOrderBy(firstColumn, secondColumn, latitude, longitude, orderDir)
        End If
    End Function
#End Region


End Class
End Namespace
