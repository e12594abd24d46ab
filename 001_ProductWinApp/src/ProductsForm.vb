Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Web.Services.Protocols

''' <summary>
''' ProductsForm の概要の説明です。
''' </summary>
Public Class ProductsForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加してください。
        ' Mono's DataGrid throws when it loses focus with no data source, so it starts on an empty table.
        ProductsGrid.DataSource = New DataTable
    End Sub

    Dim ProductsSet As DataSet

    Private Function GetLastUpdate() As DateTime

        If IsNothing(ProductsSet) Then
            Return DateTime.MinValue
        Else
            ' With no dated row (an empty table, or only rows just added), Compute returns DBNull,
            ' and the sync starts from the earliest date the service's datetime parameter takes.
            Dim last As Object = ProductsSet.Tables("products").Compute("Max(lastupdate)", "")
            Return If(IsDBNull(last), SqlTypes.SqlDateTime.MinValue.Value, CType(last, DateTime))
        End If

    End Function

    Private Sub RefreshBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshBtn.Click

        Dim WebSrv As New ProductsWebSrv.Products
        Dim ErrorRows() As DataRow
        ErrorRows = Nothing

        '---------------------------------------
        '  アップロード用データセット作成
        '---------------------------------------
        If Not IsNothing(ProductsSet) Then

            '----------------------------------------------------
            '  スタックされていたエラー行を再び更新テーブルへ返す
            '----------------------------------------------------
            Dim row As DataRow
            ' Clear the errors kept from the last sync so that HasErrors below reflects only
            ' this round's server result. Rejected rows stay changed, so GetChanges sends them
            ' again.
            For Each row In ProductsSet.Tables("products").GetErrors()
                row.ClearErrors()
            Next

            Dim AddSet As DataSet = ProductsSet.GetChanges()
            If Not IsNothing(AddSet) Then

                ' Webサービスへ更新データセット送信
                Dim RetXml As String
                RetXml = WebSrv.UpdateProductsSet(AddSet)
                ' Reading the server's DiffGram into AddSet brings back its row errors, so
                ' HasErrors shows which rows were rejected.
                AddSet.ReadXml(New StringReader(RetXml), XmlReadMode.DiffGram)

                'サーバー側更新結果を取得し、エラー行を確認する
                If AddSet.HasErrors Then
                    MsgBox("いくつかのデータを書き込めませんでした")
                    ErrorRows = AddSet.Tables("products").GetErrors()
                End If
            End If
        End If

        '----------------------------------------------
        '  商品情報更新、データセット作成・再同期処理
        '----------------------------------------------
        If IsNothing(ProductsSet) Then
            ProductsSet = WebSrv.GetProducts()
        Else

            ' 前回更新以降に変更された商品を更新
            Dim LastUpdate As DateTime = GetLastUpdate()
            Dim UpdateSet As DataSet = WebSrv.GetProductsLastUpdate(LastUpdate)

            ' 削除されたデータを反映させ、削除行を除外する
            ProductsSet.RejectChanges()

            ProductsSet.Merge(UpdateSet)
            ' Collect the rows into an array first, because removing rows while enumerating
            ' Rows would break the loop. Remove, not Delete, keeps them out of the next
            ' GetChanges.
            Dim deletedrows() As DataRow = ProductsSet.Tables("products").Select("deleted=1")
            Dim deletedrow As DataRow
            For Each deletedrow In deletedrows
                ProductsSet.Tables("products").Rows.Remove(deletedrow)
            Next
        End If

        '----------------------------------------------------
        '  エラー行の修正用処理
        '----------------------------------------------------
        If Not IsNothing(ErrorRows) Then
            Dim row As DataRow
            For Each row In ErrorRows
                ' Rows deleted locally have no Current version, so reading productid from them
                ' would fail.
                If row.HasVersion(DataRowVersion.Current) Then
                    ' Find needs productid to be the primary key of products. A refused row that the
                    ' merge removed as deleted gives Nothing, and there is nothing to mark.
                    Dim prow As DataRow = ProductsSet.Tables("products").Rows.Find(row("productid"))
                    If prow IsNot Nothing AndAlso prow.HasVersion(DataRowVersion.Current) Then
                        prow.RowError = row.RowError
                    End If
                End If
            Next
        End If

        ProductsGrid.SetDataBinding(ProductsSet, "products")

    End Sub

    Private Sub SaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.Click

        Dim fs As IsolatedStorageFileStream
        ' Before the first sync or load there is no set to save.
        If IsNothing(ProductsSet) Then Return
        '  ローカルに保存
        fs = New IsolatedStorageFileStream("productsschema.xml", FileMode.Create, FileAccess.Write)
        ProductsSet.WriteXmlSchema(fs)
        fs.Close()
        fs = New IsolatedStorageFileStream("productsdata.xml", FileMode.Create, FileAccess.Write)
        ' A DiffGram keeps row states and original values, so unsent edits can still be
        ' uploaded after loading.
        ProductsSet.WriteXml(fs, XmlWriteMode.DiffGram)
        fs.Close()

    End Sub

    Private Sub LoadBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadBtn.Click

        Dim fs As IsolatedStorageFileStream

        '  ローカルから読み込み
        ProductsSet = New DataSet
        fs = New IsolatedStorageFileStream("productsschema.xml", FileMode.Open, FileAccess.Read)
        ' Read the schema first so that the key and column types match before the data is
        ' read.
        ProductsSet.ReadXmlSchema(fs)
        fs.Close()
        fs = New IsolatedStorageFileStream("productsdata.xml", FileMode.Open, FileAccess.Read)
        ProductsSet.ReadXml(fs, XmlReadMode.Auto)
        fs.Close()

        ProductsGrid.SetDataBinding(ProductsSet, "products")

    End Sub

End Class
