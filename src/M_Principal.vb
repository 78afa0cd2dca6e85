' Prepares the app's local SQL Server CE database and loads its startup settings into shared
' module fields. Main creates the .sdf file and all its tables when the file is missing or empty,
' then calls VerConfig to read the settings row. On a first run VerConfig inserts a default
' App_Config row and calls InfoDefault to seed the fuel rows and an Actualizacoes row. The globals
' for units, language, separators and resource managers are only filled once Main has run and
' returned True. InfoDefaultPC writes the same seed rows through the separate SqlClient
' connection, which has to be assigned before it is called.
Imports system.Data.SqlServerCe
Imports system.Data.SqlClient

Module M_Principal
    Public RenvotiaDBCE As New SqlCeConnection("data source = " & GetAppPath() & BDNome & "; Password = " & EncDec("", -1).Trim)
    ''' <summary>
    ''' Created empty in Main and then replaced with a configured engine only when the database has
    ''' to be created.
    ''' </summary>
    Public QuerieEngCE As SqlCeEngine
    ''' <summary>
    ''' Used only by InfoDefaultPC in this module and never assigned here.
    ''' </summary>
    Public RenvotiaDB As SqlConnection
    Public SyncOrder As Short = 0
    ''' <summary>
    ''' Both stay Nothing until VerConfig succeeds, so anything reading resources before that gets
    ''' no manager.
    ''' </summary>
    Public LoadResGlobal, LoadResGeral As Global.System.Resources.ResourceManager
    ''' <summary>
    ''' Filled from the current culture in Main, only after the database step has succeeded.
    ''' </summary>
    Public DataSep, DecSep As String
    Public gActiveID As String = "-"
    Public gProdID As String = ""
    Public Owner_Info, Owner_Empresa As String
    Public PocketID As Guid
    Public AppDemo As Boolean
    Public AppIdioma As String
    Public Const AppID As String = "KL"
    Public Const AppVersao As String = "2.1"
    Public Const AppSubVersao As String = ".0"
    Public Const AppNome As String = "Kilometer"
    Public Const Fact_Enc As Short = 3
    Public Const AppCodigo As String = "8135"
    Public Const AppCodPos As String = "0"
    Public Const AppDaysBlock As Short = 30
	Declare Function FindWindow Lib "coredll.dll" (ByVal className() As Char, ByVal WindowsName() As Char) As Integer
    Private Declare Function SetForegroundWindow Lib "coredll.dll" (ByVal hwnd As Integer) As Boolean
    Private Const BDNome As String = "Q_KILOMETER_BDSQLCE.sdf"
    Public Const AppAssembly As String = "KilometerPPC"
    ''' <summary>
    ''' Copied from the two bit columns of App_Config by VerConfig; on a first run both are set to
    ''' True, matching the inserted values 1,1.
    ''' </summary>
    Public App_Km, App_Ltr As Boolean
    ''' <summary>
    ''' Conversion factors between the paired unit columns: for example, 100 miles × 1.609 = 160.9
    ''' km, and 10 gallons × 4.546 = 45.46 litres.
    ''' </summary>
    Public Milha_Km As Single = 1.609
    Public Gal_L As Single = 4.546

    ''' <summary>
    ''' Returns True only if creating or checking the database, VerConfig and RegistryKeys all
    ''' succeed. An exception during the database step shows a message box and returns False before
    ''' the separators are read or the settings are loaded.
    ''' </summary>
    Public Function Main() As Boolean
        Try
            QuerieEngCE = New SqlCeEngine
            ' The create branch runs when the file is absent, or when it exists and
            ' TamanhoFicheiro returns 0 for it, such as a zero-length file left behind by an
            ' interrupted create.
            If Not IO.File.Exists(GetAppPath() & BDNome) Or (IO.File.Exists(GetAppPath() & BDNome) AndAlso TamanhoFicheiro(GetAppPath() & BDNome) = 0) Then
                If IO.File.Exists(GetAppPath() & BDNome) Then
                    Dim Fileinfo As New System.IO.FileInfo(GetAppPath() & BDNome)
                    ' The attributes are reset to Normal before Delete so that a read-only flag
                    ' does not make the deletion throw.
                    Fileinfo.Attributes = IO.FileAttributes.Normal
                    IO.File.Delete(GetAppPath() & BDNome)
                End If
                QuerieEngCE = New SqlCeEngine("data source = " & GetAppPath() & BDNome & "; Password = " & EncDec("", -1).Trim)
                ' CreateDatabase throws if the file already exists, which is why an empty file is
                ' deleted first.
                QuerieEngCE.CreateDatabase()
                RenvotiaDBCE.Open()
                Dim CmdAux As New SqlCeCommand
                CmdAux.Connection = RenvotiaDBCE
                ' App_Config has no key column; VerConfig treats its first row as the settings and
                ' inserts one when the table is empty.
                CmdAux.CommandText = "CREATE TABLE App_Config (AppCon_KmMil bit NOT NULL, AppCon_LitGal bit NOT NULL, " & _
                                     "AppCon_Idioma national character varying (3) NOT NULL DEFAULT 'en', " & _
                                     "AppCon_Moeda national character varying (4) NOT NULL DEFAULT '€', " & _
                                     "AppCon_ServidorPC national character varying (30) NULL DEFAULT '', " & _
                                     "AppCon_BDPC national character varying (30) NOT NULL DEFAULT 'Q_KILOMETER_BDSQL', " & _
                                     "Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                ' From here through RevTipInterv, each table has a uniqueidentifier ROWGUIDCOL key
                ' defaulting to Newid(), plus Del, Ins and Upd bit columns that default to 0.
                CmdAux.CommandText = "CREATE TABLE Aux_TipInterv (AuxTI_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "AuxTI_Desc national character varying (100) NOT NULL, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0, Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                CmdAux.CommandText = "CREATE TABLE Aux_Combustivel (AuxComb_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "AuxComb_CustoL real NOT NULL, AuxComb_CustoG real NOT NULL, " & _
                                     "AuxComb_Res smallint NULL, Upd bit NULL DEFAUlT 0, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                ' Veiculos references Aux_Combustivel, so that table must already exist.
                ' Abastecimentos, Deslocacoes and Revisoes reference Veiculos in turn, which fixes
                ' the order of these statements. Distances are stored twice, once in the Km
                ' columns and once in the Mi/Miles columns.
                CmdAux.CommandText = "CREATE TABLE Veiculos (ve_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "ve_Marca national character varying (40) NOT NULL, ve_Matricula national character varying (15) NOT NULL, " & _
                                     "ve_Modelo national character varying (40) NOT NULL, ve_Ano smallint NULL, ve_Mes smallint NULL, " & _
                                     "ve_Km int NULL DEFAULT 0, " & _
                                     "ve_Miles int NULL DEFAULT 0, ve_AnoAq smallint NULL DEFAULT 0, ve_MesAq smallint NULL, " & _
                                     "ve_CustoIni real NULL DEFAULT 0, " & _
                                     "ve_Combust uniqueidentifier REFERENCES Aux_Combustivel(AuxComb_Cod) NOT NULL, " & _
                                     "ve_KmIni int NOT NULL, ve_MiIni int NOT NULL, ve_RevKm int NULL, ve_RevMi int NULL, ve_OleoKm int NULL, " & _
                                     "ve_OleoMi int NULL, ve_Data datetime NULL, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0, Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                ' Each refuelling stores every quantity in both unit systems: Km/Miles,
                ' Litros/Galoes, CustoL/CustoG and ValorL/ValorG. All of them are NOT NULL, so
                ' every insert must supply both values.
                CmdAux.CommandText = "CREATE TABLE Abastecimentos(ab_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "ab_Veiculo uniqueidentifier REFERENCES Veiculos(ve_Cod) NOT NULL, " & _
                                     "ab_Data datetime NOT NULL, " & _
                                     "ab_Km int NOT NULL, ab_Miles int NOT  NULL, ab_CustoL real NOT NULL," & _
                                     " ab_CustoG real NOT NULL, ab_Combust uniqueidentifier REFERENCES Aux_Combustivel(AuxComb_Cod) NOT NULL, " & _
                                     " ab_Litros real NOT NULL, ab_Galoes real NOT NULL, ab_DepCheio bit NULL, " & _
                                     "ab_ValorL real NOT NULL, ab_ValorG real NOT NULL, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0, Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                CmdAux.CommandText = "CREATE TABLE Deslocacoes (de_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "de_Veiculo uniqueidentifier REFERENCES Veiculos(ve_Cod) NOT NULL, " & _
                                     "de_Viagem national character varying(100) NOT NULL, " & _
                                     "de_DataIni datetime NOT NULL, de_HorasIni datetime NULL, " & _
                                     "de_KmIni int NOT NULL, de_MilesIni int NOT NULL, de_DataFim datetime NULL, " & _
                                     "de_HorasFim datetime NULL, de_KmFim int NOT NULL, " & _
                                     "de_MilesFim int NOT NULL, de_Servico bit NOT NULL DEFAULT 1, " & _
                                     "de_Obs national character varying(255) NULL, " & _
                                     "de_HoraIni smallint NULL, de_HoraFim smallint NULL, " & _
                                     "de_MinIni smallint NULL, de_MinFIm smallint NULL, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0, Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                ' Despesas hangs off Deslocacoes rather than Veiculos, so it is created after that
                ' table.
                CmdAux.CommandText = "CREATE TABLE Despesas (desp_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY " & _
                                     "DEFAULT Newid(), desp_Desloc uniqueidentifier REFERENCES Deslocacoes(de_Cod) " & _
                                     "NOT NULL, desp_Tipo smallint NOT NULL, " & _
                                     "desp_Descricao national character varying(50) NULL, " & _
                                     "desp_Data datetime NOT NULL, " & _
                                     "desp_Valor real NOT NULL DEFAULT 0, Ins bit NULL DEFAUlT 0, " & _
                                     "Upd bit NULL DEFAUlT 0, Del bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                CmdAux.CommandText = "CREATE TABLE Revisoes " & _
                                     "(re_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY " & _
                                     "DEFAULT Newid(), " & _
                                     "re_Veiculo uniqueidentifier REFERENCES Veiculos(ve_Cod) " & _
                                     "NOT NULL, " & _
                                     "re_Data datetime NOT NULL, re_Km int NOT NULL, " & _
                                     "re_Miles int NOT NULL, " & _
                                     "re_Local national character varying(100) NULL, " & _
                                     "re_Custo real NULL DEFAULT 0, " & _
                                     "re_Obs national character varying(255) NULL, " & _
                                     "Del bit NULL DEFAUlT 0, Ins bit NULL DEFAUlT 0, " & _
                                     "Upd bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                ' rti_Interv is the only foreign key in the schema without NOT NULL, so a row may
                ' exist with no intervention type.
                CmdAux.CommandText = "CREATE TABLE RevTipInterv (rti_Cod uniqueidentifier " & _
                                     "ROWGUIDCOL PRIMARY KEY DEFAULT Newid(), " & _
                                     "rti_Revisao uniqueidentifier REFERENCES Revisoes(re_Cod) " & _
                                     "NOT NULL, rti_Interv uniqueidentifier REFERENCES Aux_TipInterv(AuxTI_Cod), " & _
                                     "Del bit NULL DEFAUlT 0, upd bit NULL DEFAUlT 0, " & _
                                     "ins bit NULL DEFAUlT 0)"
                CmdAux.ExecuteNonQuery()
                CmdAux.CommandText = "CREATE TABLE Publicidade " & _
                                    "(pub_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY " & _
                                    "DEFAULT Newid(), "
                ' The statement is built in two string parts. pub_Numero is an IDENTITY counter
                ' kept alongside the GUID key, and pub_Tempo defaults to 3000.
                CmdAux.CommandText = CmdAux.CommandText + "pub_Numero int IDENTITY (1, 1) NOT NULL, " & _
                                    "pub_Local smallint NULL, " & _
                                    "pub_Inicio datetime NULL, " & _
                                    "pub_Fim datetime NULL, " & _
                                    "pub_Imagem image NULL, " & _
                                    "pub_FileName national character varying (50) NULL, " & _
                                    "pub_Tempo int DEFAULT 3000)"

                CmdAux.ExecuteNonQuery()
                ' InfoDefault inserts a row here on a first run, with act_LastPub set to 0.
                CmdAux.CommandText = "CREATE TABLE Actualizacoes (act_Cod uniqueidentifier ROWGUIDCOL PRIMARY KEY " & _
                                    "DEFAULT Newid(), " & _
                                    "act_Data datetime NULL, act_LastPub int NULL DEFAULT 0)"
                CmdAux.ExecuteNonQuery()
                ' Closed here because VerConfig opens the connection again only when it finds it
                ' closed.
                RenvotiaDBCE.Close()
            Else
                ' An existing non-empty file is kept and only has its attributes reset to Normal.
                Dim Fileinfo As New System.IO.FileInfo(GetAppPath() & BDNome)
                Fileinfo.Attributes = IO.FileAttributes.Normal
            End If
        Catch ex As SqlCeException
            MsgBox(CStr(Err.Number) & " - " & ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            MsgBox(CStr(Err.Number) & "- " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
        'Se tiver correcto...
        DataSep = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
        ' Reread from the current culture on every start, so a change in regional settings takes
        ' effect on the next launch.
        DecSep = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        ' RegistryKeys runs even when VerConfig has failed. Main ends up True only if both return
        ' True.
        Main = VerConfig()
        If RegistryKeys() = False Then Main = False
    End Function
    ''' <summary>
    ''' Reads the first App_Config row into App_Km, App_Ltr and AppIdioma. If the table is empty it
    ''' inserts defaults and seeds data through InfoDefault. The resource managers are created only
    ''' on success, and the Finally block closes the shared connection on every path, including
    ''' early returns.
    ''' </summary>
    Public Function VerConfig() As Boolean
        Try
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Dim CmdAux3 As SqlCeCommand
            Dim DtReaderApp As SqlCeDataReader, CmdAuxApp As New SqlCeCommand
            CmdAuxApp.Connection = RenvotiaDBCE
            CmdAux3 = New SqlCeCommand("Select * from App_Config", RenvotiaDBCE)
            DtReaderApp = CmdAux3.ExecuteReader
            ' Only the first row is read; any further rows are ignored.
            If DtReaderApp.Read Then
                App_Km = CBool(DtReaderApp.Item("AppCon_KmMil"))
                App_Ltr = CBool(DtReaderApp.Item("AppCon_LitGal"))
                AppIdioma = DtReaderApp.Item("AppCon_Idioma").ToString
                DtReaderApp.Close()
                RenvotiaDBCE.Close()
                CmdAux3 = Nothing
                DtReaderApp = Nothing
                VerConfig = True
            Else
                DtReaderApp.Close()
                RenvotiaDBCE.Close()
                RenvotiaDBCE.Open()
                ' AppIdioma keeps a value that was already assigned; only an empty one falls back
                ' to "en", the same value as the column default.
                If AppIdioma = "" Then AppIdioma = "en"
                CmdAuxApp.CommandText = "INSERT INTO App_Config (AppCon_KmMil, AppCon_LitGal, AppCon_Idioma) " & _
                                     "VALUES (1,1,@Idioma)"
                ' The language goes in as a parameter rather than being concatenated into the SQL
                ' text.
                CmdAuxApp.Parameters.Add(New SqlCeParameter("@Idioma", AppIdioma))
                CmdAuxApp.ExecuteNonQuery()
                App_Km = True
                App_Ltr = True
                ' AppDemo is set only on this first-run path; the read branch leaves it unchanged.
                AppDemo = False
                ' The App_Config row has already been inserted at this point, so a later start
                ' takes the read branch and does not call InfoDefault again.
                If Not InfoDefault() Then Return False
                VerConfig = True
            End If
            If VerConfig Then
                ' The base names must match the embedded resource names in the assembly that
                ' contains M_Principal, or later lookups will fail.
                LoadResGlobal = New Global.System.Resources.ResourceManager("KilometerPPC.ResGlobal", GetType(M_Principal).Module.Assembly)
                LoadResGeral = New Global.System.Resources.ResourceManager("KilometerPPC.ResGeral", GetType(M_Principal).Module.Assembly)
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            Return False
        Finally
            RenvotiaDBCE.Close()
        End Try
    End Function
    ''' <summary>
    ''' Inserts five Aux_Combustivel rows with fixed GUID keys and AuxComb_Res values 0 through 4,
    ''' then one Actualizacoes row. A second run fails on the first duplicate key and returns False.
    ''' The connection is left open; VerConfig closes it in its Finally block.
    ''' </summary>
    Public Function InfoDefault() As Boolean
        Try
            Dim CmdAux As SqlCeCommand
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            CmdAux = New SqlCeCommand
            CmdAux.Connection = RenvotiaDBCE
            ' InfoDefaultPC uses the same literal GUIDs, so fuel rows in both databases share keys
            ' and rows that reference them can point at the same values.
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('B6A1D28D-155D-41DB-9FB6-83496F0CBDBA', 0.99, 0.02, 0)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('3A8EE8CF-AD53-424E-92DB-8EF0DE48F972', 0.94, 0.03, 1)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('0A6A1818-3178-4F55-BBCB-0C8CFC6A16CE', 0.99, 0.04, 2)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('440B3620-D04E-40B0-BCF9-AF2DC6420D7D', 0.69, 0.05, 3)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('8C35D4FE-7E67-4B46-95D3-58AAC3F40EA6', 0.2, 0.06, 4)"
            CmdAux.ExecuteNonQuery()
            ' act_cod comes from PocketGuid.NewGuid and act_Data from Format(Today, "MM-dd-yyyy").
            ' Both are concatenated into the SQL text rather than passed as parameters.
            CmdAux.CommandText = "INSERT INTO Actualizacoes (act_cod, act_Data, act_LastPub) " & _
                                 "VALUES ('" & PocketGuid.NewGuid.ToString & "', '" & Format(Today, "MM-dd-yyyy") & "', 0)"
            CmdAux.ExecuteNonQuery()
            InfoDefault = True
        Catch ex As SqlCeException
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Performs the same seed inserts as InfoDefault, but through SqlClient on RenvotiaDB. It opens
    ''' that connection when it is closed and does not close it afterwards.
    ''' </summary>
    Public Function InfoDefaultPC() As Boolean
        Try
            Dim CmdAux As SqlCommand
            ' If RenvotiaDB has not been assigned, reading State throws NullReferenceException;
            ' the general handler catches it, shows it and returns False.
            If RenvotiaDB.State = ConnectionState.Closed Then RenvotiaDB.Open()
            CmdAux = New SqlCommand("", RenvotiaDB)
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('B6A1D28D-155D-41DB-9FB6-83496F0CBDBA', 0.99, 0.02, 0)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('3A8EE8CF-AD53-424E-92DB-8EF0DE48F972', 0.94, 0.03, 1)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('0A6A1818-3178-4F55-BBCB-0C8CFC6A16CE', 0.99, 0.04, 2)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('440B3620-D04E-40B0-BCF9-AF2DC6420D7D', 0.69, 0.05, 3)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Aux_Combustivel (AuxComb_Cod, AuxComb_CustoL, AuxComb_CustoG, AuxComb_Res) " & _
                                 "VALUES ('8C35D4FE-7E67-4B46-95D3-58AAC3F40EA6', 0.2, 0.06, 4)"
            CmdAux.ExecuteNonQuery()
            CmdAux.CommandText = "INSERT INTO Actualizacoes (act_cod, act_Data, act_LastPub) " & _
                                 "VALUES ('" & PocketGuid.NewGuid.ToString & "', '" & Format(Today, "MM-dd-yyyy") & "', 0)"
            CmdAux.ExecuteNonQuery()
            InfoDefaultPC = True
        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            MsgBox(CStr(Err.Number) & " - " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
End Module

''' <summary>
''' A sealed exception type whose three constructors pass their arguments unchanged to Exception.
''' </summary>
Public NotInheritable Class DeviceIDException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
