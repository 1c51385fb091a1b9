Option Strict On
Option Explicit On

Imports System

Namespace Brilenex.Container
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class Pictures
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared m_culture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceLookup() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Brilenex.Container.Pictures", GetType(Pictures).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースに対し、
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property ResourceCulture() As Global.System.Globalization.CultureInfo
            Get
                Return m_culture
            End Get
            Set
                m_culture = value
            End Set
        End Property
        
        '''<summary>
        '''  Circle_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Circle16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Circle_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Circle_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Circle32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Circle_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Circle_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property CircleLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Circle_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Data_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Data16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Data_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Data_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Data32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Data_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Data_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property DataLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Data_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Database_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Database16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Database_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Database_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Database32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Database_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Database_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property DatabaseLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Database_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Document_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Document16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Document_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Document_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Document32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Document_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Document_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property DocumentLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Document_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_batch_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileBatch16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_batch_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_batch_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileBatch32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_batch_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_batch_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileBatchLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_batch_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_csv_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileCsv16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_csv_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_csv_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileCsv32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_csv_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_csv_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileCsvLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_csv_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Excel_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileExcel16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Excel_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Excel_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileExcel32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Excel_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Excel_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileExcelLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Excel_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_SQL_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileSql16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_SQL_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_SQL_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileSql32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_SQL_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_SQL_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileSqlLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_SQL_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Word_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileWord16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Word_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Word_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileWord32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Word_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  file_Word_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FileWordLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("file_Word_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Function_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Function16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Function_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Function_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Function32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Function_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Function_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property FunctionLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Function_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Mail_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Mail16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Mail_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Mail_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Mail32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Mail_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Mail_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property MailLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Mail_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Person_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Person16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Person_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Person_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Person32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Person_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Person_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property PersonLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Person_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  PersonalComputer_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property PersonalComputer16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("PersonalComputer_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  PersonalComputer_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property PersonalComputer32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("PersonalComputer_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  PersonalComputer_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property PersonalComputerLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("PersonalComputer_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_CS_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramCs16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_CS_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_CS_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramCs32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_CS_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_CS_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramCsLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_CS_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_Java_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramJava16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_Java_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_Java_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramJava32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_Java_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_Java_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramJavaLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_Java_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_SQL_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramSql16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_SQL_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_SQL_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramSql32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_SQL_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_SQL_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramSqlLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_SQL_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_VB_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramVb16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_VB_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_VB_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramVb32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_VB_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program_VB_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ProgramVbLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program_VB_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program2_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Program2_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program2_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program2_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Program2_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program2_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Program2_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Program2Large() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Program2_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Schema_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Schema16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Schema_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Schema_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Schema32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Schema_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Schema_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property SchemaLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Schema_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Square1_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Square16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Square1_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Square1_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Square32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Square1_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Square1_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property SquareLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Square1_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property System16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("System_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property System32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("System_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property SystemLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("System_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Table_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Table16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Table_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Table_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property Table32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Table_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Table_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property TableLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("Table_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  View_16 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property View16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("View_16", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  View_32 に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property View32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("View_32", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  View_Large に類似した型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        '''</summary>
        Friend Shared ReadOnly Property ViewLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceLookup.GetObject("View_Large", m_culture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
