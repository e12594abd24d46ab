' Exposes a SOAP web service over a SQL Server database of products, orders and order details.
' Each method uses the one SqlConnection1 built in InitializeComponent and opens and closes it
' within its own call. Database failures become server-fault SoapExceptions. No statement removes
' a row: deletes set the deleted bit, and the listing and search reads filter on deleted = 0.
' Updates and deletes match the caller's version bytes, so a row changed by someone else in the
' meantime is left untouched. The two DataSet-based methods apply a client's changed rows in one
' Serializable transaction and return a DiffGram with server-assigned keys, versions and row
' errors.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO

''' <summary>
''' The namespace only qualifies the SOAP messages and the WSDL. It is compared as text, so clients
''' generated against it must keep exactly this value.
''' </summary>
<WebService(Namespace:="http://example.co.jp/ProductWebSrv/Products")> _
Public Class Products
    Inherits System.Web.Services.WebService

#Region " Web サービス デザイナで生成されたコード "

    ''' <summary>
    ''' This only builds the connection object through InitializeComponent and does not open it.
    ''' Each web method opens and closes the connection inside its own call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは Web サービス デザイナで必要です。
        InitializeComponent()

        'コンポーネントを初期化する際にコードを追加します
        'Sub InitializeComponent の呼び出しの後に書き込みます

    End Sub

    'Web サービス デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Web サービス デザイナで必要です。
    'Web サービス デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    Friend WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "workstation id=localhost;packet size=4096;integrated security=SSPI;data source=d" & _
        "bserver.example;persist security info=True;initial catalog=ProductDB"

    End Sub

    'Web サービスの一部として実装によってオーバーライドされる rived メソッド
    'を使用します。コンポーネントによって Dispose をオーバーライドする前に、 
    '基本クラスを呼び出してください
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: この手順は、Web サービス デザイナで必要です
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns all live products in productid order. Fill opens SqlConnection1 itself when it is
    ''' closed and closes it again afterwards, which is why no explicit Open appears here. When no
    ''' product matches, the result is an empty products table rather than an error.
    ''' </summary>
    <WebMethod(Description:="商品一覧の取得")> _
    Public Function GetProducts() As DataSet
        '商品のデータセットを作成
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT productid, productname, price, comment, lastupdate, deleted, version " & _
        "FROM products WHERE deleted = 0 ORDER BY productid", SqlConnection1)

        '商品を返却するためのデータセット
        Dim ds As New ProductDataSet

        'products テーブルを DataSet に格納する
        Try
            ' Rows go into the table named products. If the DataSet already defines that table,
            ' Fill uses it; otherwise Fill creates it from the query's columns.
            myDataAdapter.Fill(ds, "products")
        Catch ex As SqlException
            ' Only SqlException is converted here. The database message text is handed to the
            ' client inside the SOAP fault.
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Unlike GetProducts, this query does not filter on deleted, so products soft-deleted by
    ''' DeleteProduct after the given time come back with deleted = 1. The comparison is inclusive:
    ''' if a row's lastupdate equals the argument, for example both are 10:00:00.000, that row is
    ''' returned again.
    ''' </summary>
    <WebMethod(Description:="指定日時後に更新された商品一覧の取得")> _
    Public Function GetProductsLastUpdate(ByVal Lastupdate As Date) _
    As DataSet
        '商品のデータセットを作成
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT productid, productname, price, comment, lastupdate, deleted, version " & _
        "FROM products WHERE lastupdate >= @lastupdate ORDER BY productid", SqlConnection1)
        ' パラメータにコマンド引数までのレコードを指定する
        myDataAdapter.SelectCommand.Parameters.Add("@lastupdate", SqlDbType.DateTime).Value = Lastupdate

        '商品を返却するためのデータセット
        Dim ds As New ProductDataSet

        'products テーブルを DataSet に格納する
        Try
            ' The result mixes live and soft-deleted rows, and each row's deleted column tells
            ' which is which.
            myDataAdapter.Fill(ds, "products")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Applies every added, modified and deleted row of the caller's products table through one
    ''' adapter inside a Serializable transaction, then returns the DataSet as a DiffGram string.
    ''' Deleted rows become soft deletes. Each command ends with a SELECT of the same product, so
    ''' the adapter can copy the server's productid, lastupdate and version back into the row.
    ''' </summary>
    <WebMethod(Description:="商品の更新")> _
    Public Function UpdateProductsSet(ByVal UpdateDataSet As DataSet) As String
        ' The adapter gets only the three change commands and no SelectCommand. Update picks the
        ' command for each row from that row's RowState.
        Dim daUpdate As New SqlDataAdapter()
        '変更時のコマンド
        daUpdate.UpdateCommand = New SqlCommand( _
            "UPDATE products SET " & _
            " productname=@productname, price=@price, comment=@comment," & _
            " lastupdate=GETDATE(), deleted=@deleted" & _
            " WHERE productid=@id AND version=@version;" & _
            "SELECT productid,productname, price, comment, lastupdate, deleted,version" & _
            " FROM products WHERE productid=@id", SqlConnection1)

        ' The Current-version parameters carry the edited values, while @id and @version read the
        ' Original row version. The WHERE clause therefore targets the row as the client first
        ' fetched it. If another writer changed the row since then, the version no longer matches,
        ' the UPDATE touches zero rows, and the adapter treats that row as a concurrency conflict.
        With daUpdate.UpdateCommand.Parameters
            .Add(New SqlParameter( _
            "@productname", SqlDbType.NVarChar, 32, _
            ParameterDirection.Input, False, _
            0, 0, "productname", DataRowVersion.Current, Nothing))
            ' Money maps to the decimal price. The size argument has no effect for fixed-length
            ' types.
            .Add(New SqlParameter( _
            "@price", SqlDbType.Money, 8, ParameterDirection.Input, False, _
            0, 0, "price", DataRowVersion.Current, Nothing))
            ' The nullable flag is metadata only. A DBNull comment in the row is sent as NULL.
            .Add(New SqlParameter( _
            "@comment", SqlDbType.NVarChar, 80, _
            ParameterDirection.Input, True, _
            0, 0, "comment", DataRowVersion.Current, Nothing))
            ' The deleted flag is taken from the row, so a client can also soft-delete or restore
            ' a product by editing the flag instead of removing the row.
            .Add(New SqlParameter( _
            "@deleted", SqlDbType.Bit, 1, ParameterDirection.Input, False, _
            0, 0, "deleted", DataRowVersion.Current, Nothing))
            ' Reading the Original version means that a row whose productid was edited on the
            ' client still updates the record it came from.
            .Add(New SqlParameter( _
            "@id", SqlDbType.Int, 4, ParameterDirection.Input, False, _
            0, 0, "productid", DataRowVersion.Original, Nothing))
            ' Timestamp is the SQL Server rowversion type, an 8-byte value the server changes on
            ' every write. Equality therefore shows that the row is unchanged since the client
            ' read it.
            .Add(New SqlParameter("@version", SqlDbType.Timestamp, 8, _
            ParameterDirection.Input, False, 0, 0, _
            "version", DataRowVersion.Original, Nothing))
        End With
        '削除時のコマンド
        daUpdate.DeleteCommand = New SqlCommand( _
            "UPDATE products SET " & _
            " deleted = 1" & _
            " WHERE productid=@id AND version=@version;" & _
            "SELECT productid,productname, price, comment, lastupdate, deleted,version" & _
            " FROM products WHERE productid=@id", SqlConnection1)
        ' A removed DataRow only has its Original version, which is why both delete parameters
        ' read DataRowVersion.Original. The record stays in the table with deleted = 1, so product
        ' lists skip it, but GetDetails can still show its name through its join.
        With daUpdate.DeleteCommand.Parameters
            .Add(New SqlParameter( _
            "@id", SqlDbType.Int, 4, ParameterDirection.Input, False, _
            0, 0, "productid", DataRowVersion.Original, Nothing))
            .Add(New SqlParameter("@version", SqlDbType.Timestamp, 8, _
            ParameterDirection.Input, False, 0, 0, _
            "version", DataRowVersion.Original, Nothing))
        End With
        ' 追加時のコマンド
        daUpdate.InsertCommand = New SqlCommand( _
            "INSERT INTO products " & _
            " (productname, price, comment, lastupdate, deleted) VALUES" & _
            " (@productname, @price, @comment, GETDATE(), 0);" & _
            "SELECT productid,productname, price, comment, lastupdate, deleted,version" & _
            " FROM products WHERE productid=@@IDENTITY", SqlConnection1)

        ' There is no @id or @version parameter, because productid is an identity and version is
        ' generated by the server. Both are read back by the trailing SELECT through @@IDENTITY,
        ' the last identity generated in this session, and whatever productid the client gave the
        ' new row is replaced by it.
        With daUpdate.InsertCommand.Parameters
            .Add(New SqlParameter( _
            "@productname", SqlDbType.NVarChar, 32, _
            ParameterDirection.Input, False, _
            0, 0, "productname", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
            "@price", SqlDbType.Money, 8, ParameterDirection.Input, False, _
            0, 0, "price", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
            "@comment", SqlDbType.NVarChar, 80, _
            ParameterDirection.Input, True, _
            0, 0, "comment", DataRowVersion.Current, Nothing))
        End With

        ' SqlDataAdapter の ContinueUpdateOnError プロパティが True
        ' に設定されている場合でも、エラーが発生した時点で例外が
        ' スローされる。この動作は Fill メソッドをコールする場合も同様。
        daUpdate.ContinueUpdateOnError = True

        ' Left without a value so the Catch can tell whether a transaction exists. If Open or
        ' BeginTransaction throws, trans is still Nothing and no rollback is attempted.
        Dim trans As SqlTransaction
        Try
            SqlConnection1.Open()
            'トランザクションの開始
            trans = SqlConnection1.BeginTransaction(IsolationLevel.Serializable)
            'コマンドオブジェクトに現在のトランザクションを割り当てる
            daUpdate.UpdateCommand.Transaction = trans
            ' SqlClient refuses to run a command on a connection that has a pending local
            ' transaction unless the command's Transaction property is set. All three commands are
            ' therefore enlisted before Update runs.
            daUpdate.DeleteCommand.Transaction = trans
            daUpdate.InsertCommand.Transaction = trans
            ' Update walks every changed row of the products table and sends one command per row.
            ' Because ContinueUpdateOnError is set, a row whose command affects no rows is not
            ' fatal: the adapter stores the conflict in that row's RowError, leaves the row
            ' unaccepted and goes on. Rows written successfully are accepted and refreshed from
            ' their trailing SELECT.
            daUpdate.Update(UpdateDataSet, "products")
            'コミット
            trans.Commit()
        Catch ex As Exception
            '失敗した場合はロールバック
            If Not IsNothing(trans) Then
                ' This undoes every row already written in the database, even those the adapter
                ' had already accepted in the DataSet. The caller then receives only the fault,
                ' not the DiffGram.
                trans.Rollback()
            End If
            ' This catch takes any Exception, so non-SQL failures also reach the client as a
            ' server fault, such as a DataSet without a products table.
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try
        Dim sw As New System.IO.StringWriter
        ' DiffGram mode writes current and original values together with row errors, so the client
        ' can merge the result. Accepted rows arrive unchanged and carry their new ids and
        ' versions. Conflicting rows still appear as modified and carry their error text.
        UpdateDataSet.WriteXml(sw, XmlWriteMode.DiffGram)
        Return sw.ToString

    End Function

    ''' <summary>
    ''' Soft-deletes one product and stamps lastupdate, so GetProductsLastUpdate reports the
    ''' deletion. Returns True only when exactly one row matched both id and version. A missing id
    ''' and a stale version both update zero rows and give False, and the caller cannot tell the two
    ''' cases apart.
    ''' </summary>
    <WebMethod(Description:="商品の削除")> _
    Public Function DeleteProduct(ByVal productid As Integer, _
    ByVal version() As Byte) As Boolean
        Dim ret As Integer

        '商品削除用のコマンドを作成
        Dim command As New SqlCommand( _
        "UPDATE products SET " & _
        " deleted = 1, lastupdate = GETDATE() WHERE productid=@orgid AND version=@orgversion", _
        SqlConnection1)

        'パラメータ設定
        With command.Parameters
            .Add("@orgid", SqlDbType.Int).Value = productid
            ' The value must be the exact version bytes the caller read for this product. Any
            ' other bytes match no row.
            .Add("@orgversion", SqlDbType.Timestamp).Value = version
        End With

        Try
            ' Unlike Fill, ExecuteNonQuery needs an open connection. The Finally block closes it
            ' whether the command succeeded or threw.
            SqlConnection1.Open()
            'コマンドの実行
            ret = command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try

        '更新された行数が 1(正常) なら True を返す
        If ret <> 1 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Inserts a live product stamped with the server's current time. Only whether one row was
    ''' inserted is returned; the new productid is not. Text longer than the parameter sizes, 32
    ''' characters for the name and 80 for the comment, is cut to that length by SqlParameter before
    ''' it is sent.
    ''' </summary>
    <WebMethod(Description:="商品の追加")> _
    Public Function AddProduct(ByVal productname As String, _
    ByVal price As Decimal, ByVal comment As String) As Boolean
        Dim ret As Integer
        '商品追加用のコマンドを作成
        Dim command As New SqlCommand( _
        "INSERT INTO products" & _
        " (productname, price, comment, lastupdate, deleted)" & _
        " VALUES (@productname, @price, @comment, GETDATE(), 0);", _
        SqlConnection1)

        'パラメータ設定
        With command.Parameters
            .Add("@productname", SqlDbType.NVarChar, 32).Value = productname
            .Add("@price", SqlDbType.Money).Value = price
            .Add("@comment", SqlDbType.NVarChar, 80).Value = comment
        End With

        Try
            SqlConnection1.Open()
            'コマンドの実行
            ret = command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try

        '更新された行数が 1(正常) なら True を返す
        If ret <> 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the same version check as DeleteProduct. Name, price and comment are overwritten and
    ''' lastupdate is reset only while productid and version still match. The deleted flag is
    ''' neither read nor changed, so a soft-deleted product with a matching version is updated too
    ''' and stays deleted.
    ''' </summary>
    <WebMethod(Description:="商品の更新")> _
    Public Function UpdateProduct(ByVal productid As Integer, _
    ByVal version() As Byte, ByVal newproductname As String, _
    ByVal newprice As Decimal, ByVal newcomment As String) As Boolean
        Dim ret As Integer
        '商品更新用のコマンドを作成
        Dim command As New SqlCommand( _
        "UPDATE products SET " & _
        " productname=@productname, price = @price, comment = @comment, " & _
        " lastupdate = GETDATE() " & _
        " WHERE productid=@orgid AND version=@orgversion", _
        SqlConnection1)

        'パラメータ設定
        With command.Parameters
            .Add("@productname", SqlDbType.NVarChar, 32).Value = newproductname
            .Add("@price", SqlDbType.Money).Value = newprice
            .Add("@comment", SqlDbType.NVarChar, 80).Value = newcomment
            .Add("@orgid", SqlDbType.Int).Value = productid
            .Add("@orgversion", SqlDbType.Timestamp).Value = version
        End With

        Try
            SqlConnection1.Open()
            'コマンドの実行
            ret = command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally

            SqlConnection1.Close()
        End Try

        '更新された行数が 1(正常) なら True を返す
        If ret <> 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns one row per live order, with the sum of its live details as total. The detail filter
    ''' sits in the ON clause rather than in WHERE, so an order whose details are all deleted or
    ''' absent is still listed, and ISNULL turns its missing sum into 0. Example: live details of
    ''' 100 x 2 and 50 x 1, plus a deleted 999 x 1, give a total of 250.
    ''' </summary>
    <WebMethod(Description:="注文一覧の取得")> _
    Public Function GetOrders() As DataSet
        'データアダプターを介して注文を取得する
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT orderid, customername, zip, address, tel, " & _
        " orders.comment AS comment, " & _
        " orderdate, " & _
        " orders.lastupdate AS lastupdate ," & _
        " orders.deleted AS deleted, " & _
        " orders.version AS version, " & _
        " ISNULL(SUM(details.price * details.num), 0) AS total" & _
        " FROM orders LEFT JOIN details" & _
        " ON orders.orderid = details.reforderid AND details.deleted = 0" & _
        " WHERE orders.deleted = 0" & _
        " GROUP by orderid, orders.customername, zip, address,tel," & _
        " orders.comment, orders.orderdate, " & _
        " orders.lastupdate, orders.deleted," & _
        " orders.version", _
        SqlConnection1)

        '注文を返却するためのデータセット
        Dim ds As New ProductDataSet

        '注文を DataSet に格納する
        Try
            ' Every order column appears in the GROUP BY, so grouping only collapses the joined
            ' detail rows back into their order. There is no ORDER BY, so the row order is
            ' whatever the server produces.
            myDataAdapter.Fill(ds, "orders")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Marks the order's details, then the order itself, as deleted inside one Serializable
    ''' transaction. The result reflects only the orders update: ret2 is 0 when the id is missing or
    ''' the version is stale, and then the transaction is rolled back, so the details stay live. The
    ''' details count is not checked, so an order with no details deletes normally.
    ''' </summary>
    <WebMethod(Description:="注文の削除")> _
    Public Function DeleteOrder(ByVal orderid As Integer, _
    ByVal version() As Byte) As Boolean
        Dim ret1, ret2 As Integer
        'トランザクションを定義する
        Dim trans As SqlTransaction
        '詳細削除用のコマンドを作成
        Dim command1 As New SqlCommand( _
        "UPDATE details SET " & _
        " deleted = 1, lastupdate = GETDATE() WHERE reforderid=@orgid", _
        SqlConnection1)

        'パラメータ設定
        With command1.Parameters
            ' This matches every detail row of the order, whatever its deleted state, and resets
            ' each one's lastupdate.
            .Add("@orgid", SqlDbType.Int).Value = orderid
        End With

        '注文削除用のコマンドを作成
        Dim command2 As New SqlCommand( _
        " UPDATE orders SET " & _
        " deleted = 1, lastupdate = GETDATE() WHERE orderid=@orgid AND version=@orgversion", _
        SqlConnection1)

        'パラメータ設定
        With command2.Parameters
            .Add("@orgid", SqlDbType.Int).Value = orderid
            .Add("@orgversion", SqlDbType.Timestamp).Value = version
        End With

        Try
            SqlConnection1.Open()
            'トランザクションの開始
            trans = SqlConnection1.BeginTransaction( _
            IsolationLevel.Serializable)
            ' Both commands must carry the transaction before they run. While the transaction is
            ' open, SqlClient throws for any command on this connection that lacks it.
            command1.Transaction = trans
            command2.Transaction = trans
            'コマンドの実行
            ret1 = command1.ExecuteNonQuery()
            ' The details are updated first, then the order row. Under Serializable, both keep
            ' their locks until the commit or rollback below.
            ret2 = command2.ExecuteNonQuery()
            ' The details' update is kept only when the order itself matched.
            If ret2 = 1 Then
                trans.Commit()
            Else
                trans.Rollback()
            End If
        Catch ex As SqlException
            ' trans is still Nothing when Open or BeginTransaction failed, and then there is
            ' nothing to roll back.
            If Not IsNothing(trans) Then
                trans.Rollback()
            End If
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try

        '更新された行数が 1(正常) なら True を返す
        If ret2 <> 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Inserts a live order, sets both orderdate and lastupdate to the server's current time, and
    ''' returns the new orderid. The INSERT in the batch produces no result set, so ExecuteScalar
    ''' reads the first column of the first row of the trailing SELECT, which is the identity just
    ''' generated in this session.
    ''' </summary>
    <WebMethod(Description:="注文の追加")> _
    Public Function AddOrder(ByVal customername As String, ByVal zip As String, _
    ByVal address As String, ByVal tel As String, ByVal comment As String) As Integer

        Dim neworderid As Integer
        '注文追加用のコマンドを作成
        Dim command As New SqlCommand( _
        "INSERT INTO orders" & _
        "(customername, zip, address, tel, comment, orderdate, " & _
        "lastupdate, deleted)" & _
        " VALUES (@customername, @zip, @address, @tel, " & _
        "@comment, GETDATE(), GETDATE(), 0);" & _
        "SELECT orderid FROM orders WHERE orderid=@@IDENTITY", _
        SqlConnection1)

        'パラメータ設定
        With command.Parameters
            ' The sizes match the other order methods: customername 100, zip 10, address 100, tel
            ' 32 and comment 80 characters. Longer text is cut to these lengths before it is sent.
            .Add("@customername", SqlDbType.NVarChar, 100).Value = customername
            .Add("@zip", SqlDbType.NVarChar, 10).Value = zip
            .Add("@address", SqlDbType.NVarChar, 100).Value = address
            .Add("@tel", SqlDbType.NVarChar, 32).Value = tel
            .Add("@comment", SqlDbType.NVarChar, 80).Value = comment
        End With
        neworderid = -1
        Try
            ' The INSERT and the SELECT travel as one batch on the same session, which is what
            ' lets @@IDENTITY see the row just added.
            SqlConnection1.Open()
            'コマンドの実行
            neworderid = CInt(command.ExecuteScalar())
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try

        Return neworderid
    End Function

    ''' <summary>
    ''' Overwrites the contact fields and comment of one order while orderid and version still
    ''' match, and resets lastupdate. orderdate, the deleted flag and the order's details stay as
    ''' they are. Returns True only when exactly one row was updated.
    ''' </summary>
    <WebMethod(Description:="注文の更新")> _
    Public Function UpdateOrder(ByVal orderid As Integer, _
    ByVal version() As Byte, ByVal newcustomername As String, _
    ByVal newzip As String, ByVal newaddress As String, _
    ByVal newtel As String, ByVal newcomment As String) As Boolean
        Dim ret As Integer
        '注文更新用のコマンドを作成
        Dim command As New SqlCommand( _
        "UPDATE orders SET " & _
        " customername=@customername, zip=@zip, address=@address," & _
        " tel=@tel, comment=@comment, " & _
        "lastupdate=GETDATE() " & _
        "WHERE orderid=@orgid AND version=@orgversion", _
        SqlConnection1)

        'パラメータ設定
        With command.Parameters
            .Add("@customername", SqlDbType.NVarChar, 100).Value = newcustomername
            .Add("@zip", SqlDbType.NVarChar, 10).Value = newzip
            .Add("@address", SqlDbType.NVarChar, 100).Value = newaddress
            .Add("@tel", SqlDbType.NVarChar, 32).Value = newtel
            .Add("@comment", SqlDbType.NVarChar, 80).Value = newcomment
            .Add("@orgid", SqlDbType.Int).Value = orderid
            .Add("@orgversion", SqlDbType.Timestamp).Value = version
        End With

        Try
            SqlConnection1.Open()
            'コマンドの実行
            ret = command.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try

        '更新された行数が 1(正常) なら True を返す
        If ret <> 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fills one DataSet with two tables for a single order. orders holds the header row with its
    ''' total, computed as in GetOrders, and details holds the order's live lines with subtotal and
    ''' product name. Each Fill opens and closes the connection on its own, so the two reads run as
    ''' separate statements. A missing or soft-deleted order leaves both tables empty.
    ''' </summary>
    <WebMethod(Description:="明細の取得")> _
    Public Function GetDetails(ByVal orderid As Integer) As DataSet
        Dim ds As New ProductDataSet
        '明細ヘッダを取得する
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT orderid, customername, zip, address, tel, " & _
        " orders.comment AS comment, " & _
        " orderdate, " & _
        " orders.lastupdate AS lastupdate ," & _
        " orders.deleted AS deleted, " & _
        " orders.version AS version, " & _
        " ISNULL(SUM(details.price * details.num), 0) AS total" & _
        " FROM orders LEFT JOIN details" & _
        " ON orders.orderid = details.reforderid AND details.deleted = 0" & _
        " WHERE orders.deleted = 0 AND orderid = @orderid" & _
        " GROUP by orderid, orders.customername, zip, address,tel," & _
        " orders.comment, orders.orderdate, " & _
        " orders.lastupdate, orders.deleted," & _
        " orders.version" _
        , SqlConnection1)

        With myDataAdapter.SelectCommand.Parameters
            .Add("@orderid", SqlDbType.Int).Value = orderid
        End With
        '注文を DataSet に格納する
        Try
            ' The header query groups by every order column, so for one orderid it yields at most
            ' one row.
            myDataAdapter.Fill(ds, "orders")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        '明細を取得する
        Dim myDataAdapter2 As New SqlDataAdapter( _
        "SELECT detailid, reforderid, refproductid," & _
        " details.price AS price, num," & _
        " details.comment AS comment," & _
        " details.lastupdate AS lastupdate," & _
        " details.deleted AS deleted," & _
        " details.version AS version," & _
        " details.price * details.num AS subtotal," & _
        " productname" & _
        " FROM details INNER JOIN orders ON" & _
        " orders.orderid = details.reforderid AND orders.deleted = 0" & _
        " AND orders.orderid = @orderid " & _
        " LEFT JOIN products ON products.productid = details.refproductid" & _
        " WHERE details.deleted = 0", _
        SqlConnection1)

        ' The INNER JOIN to orders carries the orderid and deleted filters, so the details of a
        ' deleted order are dropped even when the details themselves are live. products is LEFT
        ' JOINed without a deleted filter: soft-deleted products still supply their name, and a
        ' detail whose product row is missing returns productname as NULL. subtotal is computed
        ' per line, so price 300 and num 2 give 600.
        With myDataAdapter2.SelectCommand.Parameters
            .Add("@orderid", SqlDbType.Int).Value = orderid
        End With

        '明細を DataSet に格納する
        Try
            myDataAdapter2.Fill(ds, "details")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Substring search on live products. The value is wrapped in % on the server, so 'pen' matches
    ''' both 'Ballpen' and 'Pencil'. Characters such as %, _ or [ inside the value keep their LIKE
    ''' meaning, and an empty string matches every product with a non-null name.
    ''' </summary>
    <WebMethod(Description:="特定の文字列を含む商品一覧を返す")> _
    Public Function GetProductsByName(ByVal productname As String) As DataSet
        '商品のデータセットを作成
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT productid, productname, price, comment, lastupdate, deleted, version " & _
        "FROM products WHERE deleted = 0 AND productname like '%' + @productname + '%' ORDER BY productid", SqlConnection1)

        ' パラメータにコマンド引数までのレコードを指定する
        myDataAdapter.SelectCommand.Parameters.Add("@productname", SqlDbType.NVarChar, 32).Value = productname

        '商品を返却するためのデータセット
        Dim ds As New ProductDataSet

        'products テーブルを DataSet に格納する
        Try
            myDataAdapter.Fill(ds, "products")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Exact-match counterpart of GetProductsByName. Equality follows the column collation, and SQL
    ''' Server ignores trailing spaces when comparing with =, so 'Pen ' also finds 'Pen'.
    ''' </summary>
    <WebMethod(Description:="特定の商品名に合致する商品を返す")> _
    Public Function GetProductsByEqualName(ByVal productname As String) As DataSet
        '商品のデータセットを作成
        Dim myDataAdapter As New SqlDataAdapter( _
        "SELECT productid, productname, price, comment, lastupdate, deleted, version " & _
        "FROM products WHERE deleted = 0 AND productname = @productname ORDER BY productid", SqlConnection1)

        ' パラメータにコマンド引数までのレコードを指定する
        myDataAdapter.SelectCommand.Parameters.Add("@productname", SqlDbType.NVarChar, 32).Value = productname

        '商品を返却するためのデータセット
        Dim ds As New ProductDataSet

        'products テーブルを DataSet に格納する
        Try
            myDataAdapter.Fill(ds, "products")
        Catch ex As SqlException
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Applies a client's changes to an orders table and a details table in one Serializable
    ''' transaction, then returns the DataSet as a DiffGram. Changed rows are sent in six Update
    ''' calls, each on a filtered array of rows. The fixed order makes deleted details precede
    ''' deleted orders, and makes new orders exist before their new details, so those details can
    ''' take the orderid the server assigned.
    ''' </summary>
    <WebMethod(Description:="注文および明細の更新")> _
    Public Function UpdateOrderDetails(ByVal UpdateDataSet As DataSet) As String
        ' Two adapters are needed because an adapter has one set of commands for one table. Both
        ' use SqlConnection1 and share the same transaction.
        Dim daOrderUpdate As New SqlDataAdapter()
        Dim daDetailUpdate As New SqlDataAdapter()

        ' orderdate and deleted come from the client's current row, so a modified order can change
        ' its date or be soft-deleted through the flag.
        daOrderUpdate.UpdateCommand = New SqlCommand( _
            "UPDATE orders SET " & _
            " customername=@customername, zip=@zip, address=@address," & _
            " tel=@tel, comment=@comment, orderdate=@orderdate," & _
            " lastupdate=GETDATE(), deleted=@deleted" & _
            " WHERE orderid=@id AND version=@version" _
                                         , SqlConnection1)

        With daOrderUpdate.UpdateCommand.Parameters
            .Add(New SqlParameter( _
                     "@customername", SqlDbType.NVarChar, 100, _
                     ParameterDirection.Input, False, _
                     0, 0, "customername", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@zip", SqlDbType.NVarChar, 10, _
                     ParameterDirection.Input, True, _
                     0, 0, "zip", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@address", SqlDbType.NVarChar, 100, _
                     ParameterDirection.Input, True, _
                     0, 0, "address", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@tel", SqlDbType.NVarChar, 32, _
                     ParameterDirection.Input, True, _
                     0, 0, "tel", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@comment", SqlDbType.NVarChar, 80, _
                     ParameterDirection.Input, True, _
                     0, 0, "comment", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@orderdate", SqlDbType.DateTime, 8, _
                     ParameterDirection.Input, False, _
                     0, 0, "orderdate", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                     "@deleted", SqlDbType.Bit, 1, _
                     ParameterDirection.Input, False, _
                     0, 0, "deleted", DataRowVersion.Current, Nothing))
            ' The key and version come from the Original row version, as in UpdateProductsSet. A
            ' stale version therefore turns the row into a conflict instead of an overwrite.
            .Add(New SqlParameter( _
                     "@id", SqlDbType.Int, 4, _
                     ParameterDirection.Input, False, _
                     0, 0, "orderid", DataRowVersion.Original, Nothing))
            .Add(New SqlParameter( _
                     "@version", SqlDbType.Timestamp, 8, _
             ParameterDirection.Input, False, 0, 0, _
                     "version", DataRowVersion.Original, Nothing))
        End With

        '削除時のコマンド
        daOrderUpdate.DeleteCommand = New SqlCommand( _
            "UPDATE orders SET deleted=1 " & _
            "WHERE orderid=@id AND version=@version" _
                                         , SqlConnection1)
        ' Deleting an order only sets the order's flag. Its details are handled by the
        ' deleted-details pass, which runs before this one.
        With daOrderUpdate.DeleteCommand.Parameters
            .Add(New SqlParameter( _
                               "@id", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "orderid", DataRowVersion.Original, Nothing))
            .Add(New SqlParameter( _
                               "@version", SqlDbType.Timestamp, 8, _
                               ParameterDirection.Input, False, 0, 0, _
                               "version", DataRowVersion.Original, Nothing))
        End With

        ' 追加時のコマンド
        daOrderUpdate.InsertCommand = New SqlCommand( _
            "INSERT INTO orders " & _
            " (customername, zip, address, tel, comment, orderdate, lastupdate, deleted) VALUES" & _
            " (@customername, @zip, @address, @tel, @comment, GETDATE(), GETDATE(), 0);" & _
            "SELECT orderid, customername, zip, address, tel, comment, orderdate, lastupdate, " & _
            "deleted, version FROM orders WHERE orderid=@@IDENTITY" _
                                         , SqlConnection1)

        ' The SELECT after the insert copies the server-assigned orderid and version into the new
        ' order row, and the handlers further down move new detail rows that carried the client's
        ' placeholder orderid onto it.
        With daOrderUpdate.InsertCommand.Parameters
            .Add(New SqlParameter( _
                               "@customername", SqlDbType.NVarChar, 100, _
                               ParameterDirection.Input, False, _
                               0, 0, "customername", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@zip", SqlDbType.NVarChar, 10, _
                               ParameterDirection.Input, True, _
                               0, 0, "zip", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@address", SqlDbType.NVarChar, 100, _
                               ParameterDirection.Input, True, _
                               0, 0, "address", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@tel", SqlDbType.NVarChar, 32, _
                               ParameterDirection.Input, True, _
                               0, 0, "tel", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@comment", SqlDbType.NVarChar, 80, _
                               ParameterDirection.Input, True, _
                               0, 0, "comment", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@orderdate", SqlDbType.DateTime, 8, _
                               ParameterDirection.Input, False, _
                               0, 0, "orderdate", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@deleted", SqlDbType.Bit, 1, _
                               ParameterDirection.Input, False, _
                               0, 0, "deleted", DataRowVersion.Current, Nothing))
        End With


        '変更時のコマンド
        daDetailUpdate.UpdateCommand = New SqlCommand( _
            "UPDATE details SET " & _
            " reforderid=@reforderid, refproductid=@refproductid," & _
            " price=@price, num=@num, comment=@comment," & _
            " lastupdate=GETDATE(), deleted=@deleted" & _
            " WHERE detailid=@id AND version=@version;" & _
            "SELECT detailid, reforderid, refproductid, price, num, comment, lastupdate, deleted, version " & _
            "FROM details WHERE detailid=@id" _
                                         , SqlConnection1)

        ' reforderid is written from the current row, so editing it moves a detail to another
        ' order. The trailing SELECT returns the row as stored, which lets the adapter copy the
        ' new version back so the client can edit the detail again without a conflict.
        With daDetailUpdate.UpdateCommand.Parameters
            .Add(New SqlParameter( _
                               "@reforderid", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "reforderid", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@refproductid", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "refproductid", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@price", SqlDbType.Money, 8, _
                               ParameterDirection.Input, False, _
                               0, 0, "price", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@num", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "num", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@comment", SqlDbType.NVarChar, 80, _
                               ParameterDirection.Input, True, _
                               0, 0, "comment", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@deleted", SqlDbType.Bit, 1, _
                               ParameterDirection.Input, False, _
                               0, 0, "deleted", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                               "@id", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "detailid", DataRowVersion.Original, Nothing))
            .Add(New SqlParameter( _
                               "@version", SqlDbType.Timestamp, 8, _
                               ParameterDirection.Input, False, 0, 0, _
                             "version", DataRowVersion.Original, Nothing))
        End With

        '削除時のコマンド
        daDetailUpdate.DeleteCommand = New SqlCommand( _
            "UPDATE details SET deleted=1 " & _
            "WHERE detailid=@id AND version=@version; " & _
            "SELECT detailid, reforderid, refproductid, price, num, comment, lastupdate, deleted, version " & _
            "FROM details WHERE detailid=@id" _
                                         , SqlConnection1)
        ' This is a soft delete keyed on the Original detailid and version. A concurrent change
        ' makes it match nothing, and the row is kept with an error.
        With daDetailUpdate.DeleteCommand.Parameters
            .Add(New SqlParameter( _
                               "@id", SqlDbType.Int, 4, _
                               ParameterDirection.Input, False, _
                               0, 0, "detailid", DataRowVersion.Original, Nothing))
            .Add(New SqlParameter( _
                               "@version", SqlDbType.Timestamp, 8, _
                               ParameterDirection.Input, False, 0, 0, _
                               "version", DataRowVersion.Original, Nothing))
        End With

        ' 追加時のコマンド
        daDetailUpdate.InsertCommand = New SqlCommand( _
            "INSERT INTO details " & _
            " (reforderid, refproductid, price, num, comment, lastupdate, deleted) VALUES" & _
            " (@reforderid, @refproductid, @price, @num, @comment, GETDATE(), 0);" & _
            "SELECT detailid," & _
            "reforderid, refproductid, price, num, comment, lastupdate, deleted, version " & _
            "FROM details WHERE detailid=@@IDENTITY" _
                                         , SqlConnection1)

        ' reforderid is read when the command is sent. The RowUpdated handler below must therefore
        ' have replaced any placeholder order id before the new-details pass runs.
        With daDetailUpdate.InsertCommand.Parameters
            .Add(New SqlParameter( _
                "@reforderid", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, _
                0, 0, "reforderid", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                "@refproductid", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, _
                0, 0, "refproductid", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                "@price", SqlDbType.Money, 8, _
                ParameterDirection.Input, False, _
                0, 0, "price", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                "@num", SqlDbType.Int, 4, _
                ParameterDirection.Input, False, _
                0, 0, "num", DataRowVersion.Current, Nothing))
            .Add(New SqlParameter( _
                "@comment", SqlDbType.NVarChar, 80, _
                ParameterDirection.Input, True, _
                0, 0, "comment", DataRowVersion.Current, Nothing))
        End With

        'SQL Server の場合
        daOrderUpdate.InsertCommand.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord
        ' Holds the client-side orderid of the order row currently being inserted. Both handlers
        ' share it, and it is overwritten for each inserted order; this works because RowUpdating
        ' and RowUpdated fire as a pair for each row.
        Dim placeholder As Object = Nothing
        ' Runs before the INSERT is sent, while the row still carries the id the client gave it,
        ' such as -1.
        AddHandler daOrderUpdate.RowUpdating, Sub(sender As Object, e As SqlRowUpdatingEventArgs)
                                                  If e.StatementType = StatementType.Insert Then placeholder = e.Row("orderid")
                                              End Sub
        ' Runs after the INSERT batch, once FirstReturnedRecord has copied the server's orderid
        ' into the row. Example: the client added order -1 with two details whose reforderid is
        ' -1. The server assigns 57, and both details are set to 57 before the new-details pass
        ' sends them.
        AddHandler daOrderUpdate.RowUpdated, Sub(sender As Object, e As SqlRowUpdatedEventArgs)
                                                 If e.StatementType <> StatementType.Insert Then Return
                                                 ' Only details still in the Added state are
                                                 ' rewritten. Equals compares both the boxed value
                                                 ' and its type, so the placeholder and reforderid
                                                 ' must hold the same number of the same type to
                                                 ' match.
                                                 For Each detail As DataRow In UpdateDataSet.Tables("details").Select(Nothing, Nothing, DataViewRowState.Added)
                                                     If detail("reforderid").Equals(placeholder) Then detail("reforderid") = e.Row("orderid")
                                                 Next
                                             End Sub

        ' SqlDataAdapter の ContinueUpdateOnError プロパティが True
        ' に設定されている場合でも、エラーが発生した時点で例外が
        ' スローされる。この動作は Fill メソッドをコールする場合も同様。
        daOrderUpdate.ContinueUpdateOnError = True
        ' For both adapters, a row whose command hits no row because its version changed keeps an
        ' error in RowError, and the remaining passes continue. Such row errors do not prevent the
        ' commit.
        daDetailUpdate.ContinueUpdateOnError = True

        Dim trans As SqlTransaction
        ' The six passes below run in a fixed order: deleted details, deleted orders, added
        ' orders, modified orders, added details, modified details. Placing new orders before new
        ' details gives the RowUpdated handler time to rewrite the details' reforderid before they
        ' are inserted.
        Try
            SqlConnection1.Open()
            'トランザクションの開始
            trans = SqlConnection1.BeginTransaction(IsolationLevel.Serializable)
            '更新コマンドを設定する
            daOrderUpdate.UpdateCommand.Transaction = trans
            ' All six commands are enlisted before the first Update call, since any command still
            ' lacking the open transaction would be refused.
            daOrderUpdate.DeleteCommand.Transaction = trans
            daOrderUpdate.InsertCommand.Transaction = trans
            daDetailUpdate.UpdateCommand.Transaction = trans
            daDetailUpdate.DeleteCommand.Transaction = trans
            daDetailUpdate.InsertCommand.Transaction = trans
            '削除された明細を更新する
            daDetailUpdate.Update( _
                               UpdateDataSet.Tables("details").Select(Nothing, _
                                                                      Nothing, DataViewRowState.Deleted))
            '削除された注文を更新する
            daOrderUpdate.Update(UpdateDataSet.Tables("orders").Select(Nothing, _
                                                                       Nothing, DataViewRowState.Deleted))
            '新規注文を更新する
            daOrderUpdate.Update(UpdateDataSet.Tables("orders").Select(Nothing, _
                                                                       Nothing, DataViewRowState.Added))
            '変更された注文を更新する
            daOrderUpdate.Update(UpdateDataSet.Tables("orders").Select(Nothing, _
                                                                 Nothing, DataViewRowState.ModifiedCurrent))
            '新規明細を更新する
            daDetailUpdate.Update( _
                               UpdateDataSet.Tables("details").Select(Nothing, _
                                                                      Nothing, DataViewRowState.Added))
            '変更された明細を更新する
            daDetailUpdate.Update( _
                               UpdateDataSet.Tables("details").Select(Nothing, _
                                                                      Nothing, DataViewRowState.ModifiedCurrent))
            'コミット
            trans.Commit()
        Catch ex As SqlException
            '失敗した場合はロールバック
            If Not IsNothing(trans) Then
                ' This undoes all six passes, but rows the adapter already accepted in the DataSet
                ' stay accepted. The caller receives only the fault.
                trans.Rollback()
            End If
            Throw New SoapException("データベースエラー：" & _
            ex.Message, SoapException.ServerFaultCode)
        Finally
            SqlConnection1.Close()
        End Try
        Dim sw As New System.IO.StringWriter
        ' Same DiffGram return as UpdateProductsSet, now covering both tables. New orders and
        ' details appear with their server ids and the rewritten reforderid, and conflicting rows
        ' carry their RowError.
        UpdateDataSet.WriteXml(sw, XmlWriteMode.DiffGram)
        Return sw.ToString
    End Function

End Class
