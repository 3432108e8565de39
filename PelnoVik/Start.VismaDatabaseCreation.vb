' Creates and seeds a new SQL Server database of profile, client, parameter, setup, format and
' import-tracking tables, records it in a system database, and runs a per-company view script
' against a named business database. Visma_CreateBBDb sends one statement at a time over its own
' connection and stops at the first failure, so the order of its steps follows the foreign keys
' between tables. Visma_CreateBBFrmViews picks one of two script files from a version it reads,
' splits the file into GO-separated batches, runs them on a second connection, and then records
' the company number in the bbUpdatedViews table that Visma_CreateBBDb creates. Both functions
' pass errors they catch back to the caller as new exceptions that carry the function name and the
' failing SQL text.
Option Strict Off
Option Explicit On

Partial Module Start
    
    ''' <summary>
    ''' Builds the database named by sBBDatabase step by step: database, tables, foreign keys, then
    ''' seed rows in bbSetup and bbFormat, and finally points the system database's EftInf row at
    ''' it. oMyDalSelect is used only to look up the report path. sUser is stored as ChUsr in every
    ''' inserted row. The function returns True only when every step succeeds; otherwise it throws,
    ''' with the SQL that was running attached.
    ''' </summary>
    Private Function Visma_CreateBBDb(ByRef oMyDalSelect As valdeNia.DAL, ByVal sBBDatabase As String, ByVal sSystemDatabase As String, ByVal sUser As String) As Boolean
        Dim oMyDal As valdeNia.DAL = New valdeNia.DAL
        Dim sSQLFirstPart As String
        Dim sVersion As String
        Dim sReportPath As String
        Dim lCounter As Long
        Dim sTmp As String

        Try
            ' Doubling each single quote keeps the user name a single SQL string literal in the
            ' inserts below. For example, O'Neil becomes O''Neil, which SQL Server reads back as
            ' O'Neil.
            sUser = Replace(sUser, "'", "''")
            ' Every statement below runs on this connection. Because each table name is fully
            ' qualified with sBBDatabase, the statements reach the new database without changing
            ' the connection's current database.
            oMyDal = ConnectToVismaBusinessDB(False, sTmp, True)
            ' The same version string is written to bbSetup.bbDBVersion and to EftInf.EftVer, so
            ' the two always hold the same value after a successful run.
            sVersion = ("1.0.0")
            ' Stays empty until the system database is read, just before bbSetup is filled.
            sReportPath = ""

            '20.08.2013 - Added this code to prevent MS DTC from starting
            oMyDal.TEST_UseCommitFromOutside = True

            'Store first part of the SQL statements into a string
            sSQLFirstPart = "SET IMPLICIT_TRANSACTIONS OFF"
            ' SQL Server does not allow CREATE DATABASE inside a user transaction. With implicit
            ' transactions off, each statement that follows commits on its own.
            oMyDal.SQL = sSQLFirstPart
            ' Every DDL step follows this pattern: a False result turns the DAL's error text into
            ' an exception, and the handler adds the SQL that failed.
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If


            ' sBBDatabase is inserted without brackets, here and in every three-part name below,
            ' so it must be a plain identifier that needs no quoting.
            sSQLFirstPart = "CREATE DATABASE " & sBBDatabase

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbProfileGroup
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbProfileGroup]([ProfileGroupId] [int] NOT NULL, "
            ' ChDt, ChTm and ChUsr recur in most tables. The inserts fill them as an integer
            ' yyyymmdd date, an integer hhmm time and the user name, so sUser must fit in 24
            ' characters.
            sSQLFirstPart = sSQLFirstPart & "[Name] [varchar](128) NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbProfileGroup_pk] PRIMARY KEY CLUSTERED "
            sSQLFirstPart = sSQLFirstPart & "([ProfileGroupId] Asc "
            ' The index options are spelled out explicitly, and both the key and the table are
            ' placed on the PRIMARY filegroup.
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            ' bbProfileGroup has to exist before bbProfile and bbClient, because both of their
            ' foreign keys reference its key.
            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbProfile
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbProfile]([ProfileId] [int] NOT NULL, "
            sSQLFirstPart = sSQLFirstPart & "[ProfileName] [varchar](128) NULL, "
            sSQLFirstPart = sSQLFirstPart & "[ProfileGroupId] [int] NULL, "
            sSQLFirstPart = sSQLFirstPart & "[Export] [bit] NOT NULL, "
            sSQLFirstPart = sSQLFirstPart & "[FormatId] [int] NULL, "
            sSQLFirstPart = sSQLFirstPart & "[Path_file] [varchar](512) NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbProfile_pk] PRIMARY KEY CLUSTERED ([ProfileId] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The foreign key can only be added once both tables exist. WITH CHECK validates
            ' existing rows, and the table is still empty at this point.
            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbProfile]  WITH CHECK ADD  CONSTRAINT [fk_bbProfileGroup_bbProfile] FOREIGN KEY([ProfileGroupId]) "
            sSQLFirstPart = sSQLFirstPart & "References " & sBBDatabase & ".[dbo].[bbProfileGroup]([ProfileGroupId])"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Explicitly marks the new foreign key as enabled.
            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbProfile] CHECK CONSTRAINT [fk_bbProfileGroup_bbProfile]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbClient
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbClient]([ClientId] [int] NOT NULL, "
            ' FrmNo and BPartNo are mandatory for every client row. The client's ProfileGroupId is
            ' required as well.
            sSQLFirstPart = sSQLFirstPart & "[FrmNo] [int] NOT NULL, [BPartNo] [int] NOT NULL, "
            sSQLFirstPart = sSQLFirstPart & "[InternalClientId] [varchar](64) NULL, [ClientName] [varchar](128) NULL, "
            sSQLFirstPart = sSQLFirstPart & "[AccountNo] [varchar](128) NULL, [ProfileGroupId] [int] NOT NULL, "
            sSQLFirstPart = sSQLFirstPart & "[Div1] [varchar](128) NULL, [Div2] [varchar](128) NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbClient_pk] PRIMARY KEY CLUSTERED ([ClientId] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Because bbClient.ProfileGroupId is NOT NULL, every client must point to an existing
            ' group. In bbProfile the same column is nullable, so there the key is only enforced
            ' when a value is set.
            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbClient]  WITH CHECK ADD  "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [fk_bbProfileGroup_bbClient] FOREIGN KEY([ProfileGroupId]) "
            sSQLFirstPart = sSQLFirstPart & "References " & sBBDatabase & ".[dbo].[bbProfileGroup]([ProfileGroupId])"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbClient] CHECK CONSTRAINT [fk_bbProfileGroup_bbClient]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbParameter
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbParameter]([ParameterId] [int] NOT NULL, [BB_Id] [varchar](64) NULL, "
            ' ProfileId is nullable, so a parameter row may exist without a profile. The foreign
            ' key added below applies only when ProfileId is set.
            sSQLFirstPart = sSQLFirstPart & "[LRS_ID] [int] NULL, [ProfileId] [int] NULL, [Value] [varchar](512) NULL, "
            sSQLFirstPart = sSQLFirstPart & "[AllowedValues] [varchar](512) NULL, [ParameterType] [int] NULL, [DataType] [int] NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbParameter_pk] PRIMARY KEY CLUSTERED([ParameterId] Asc"
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' bbProfile was created earlier, so this reference to it can be resolved now.
            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbParameter]  WITH CHECK ADD "
            sSQLFirstPart = sSQLFirstPart & " CONSTRAINT [fk_ProfileId] FOREIGN KEY([ProfileId])"
            sSQLFirstPart = sSQLFirstPart & " References " & sBBDatabase & ".[dbo].[bbProfile]([ProfileId])"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQLFirstPart = "ALTER TABLE " & sBBDatabase & ".[dbo].[bbParameter] CHECK CONSTRAINT [fk_ProfileId]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbSetup
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbSetup]([PKID] [int] NOT NULL, [bbDBVersion] [varchar](28) NULL, [ReportPath] [varchar](512) NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            ' bbSetup is keyed on PKID and receives the single row with PKID 1 further down.
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbPK_ID] PRIMARY KEY CLUSTERED ([PKID] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The report path is read through the caller's connection from the system database.
            ' Single quotes are then doubled because the path is embedded in a quoted literal in
            ' the bbSetup insert.
            sReportPath = Visma_RetrieveProgramDataPelnoVik(oMyDalSelect, sSystemDatabase)
            sReportPath = Replace(sReportPath, "'", "''")

            'Create Table bbFormat
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbFormat]([FormatID] [int] NOT NULL, [FormatName] [varchar](128) NULL, "
            ' Each format row carries direction flags (Outgoing, Incoming, DirectDebit, eInvoice),
            ' whether return files exist, and a free-text payment type.
            sSQLFirstPart = sSQLFirstPart & "[Outgoing] [bit] NULL, [Incoming] [bit] NULL, [DirectDebit] [bit] NULL, [eInvoice] [bit] NULL, [FormatHasReturnFiles] [bit] NULL, [TypeOfPayment] [varchar](128) NULL, [ChDt] [int] NOT NULL, [ChTm] [smallint] NOT NULL, [ChUsr] [varchar](24) NOT NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbFormat_pk] PRIMARY KEY CLUSTERED ([FormatID] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbUpdatedViews
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbUpdatedViews]([FrmNo] [int] NOT NULL "
            ' Holds one row per company number. Visma_CreateBBFrmViews adds the row after it has
            ' run that company's view batches.
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [bbFrmNo_ID] PRIMARY KEY CLUSTERED ([FrmNo] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Create Table bbImportedFiles
            sSQLFirstPart = "CREATE TABLE " & sBBDatabase & ".[dbo].[bbImportedFiles]([PK_IFID] [int] NOT NULL, [Identifier] [varchar](128) NULL, [Bank] [varchar](64) NULL, "
            ' Unlike the other tables, bbImportedFiles has no ChDt/ChTm/ChUsr columns.
            ' DateImported is kept as text of up to 10 characters.
            sSQLFirstPart = sSQLFirstPart & "[FormatType] [int] NULL, [Name] [varchar](128) NULL, [DateImported] [varchar](10) NULL, [Succeeded] [bit] NULL, [InProgress] [bit] NULL "
            sSQLFirstPart = sSQLFirstPart & "CONSTRAINT [PK_IFindex] PRIMARY KEY CLUSTERED ([PK_IFID] Asc "
            sSQLFirstPart = sSQLFirstPart & ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
            sSQLFirstPart = sSQLFirstPart & ") ON [PRIMARY]"

            oMyDal.SQL = sSQLFirstPart
            If Not oMyDal.ExecuteNonQuery Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'Insert the BB Version into bbSetup
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbSetup(PKID, bbDBVersion, ReportPath, ChDt, ChTm, ChUsr)"
            ' The setup row always gets PKID 1 and takes the version and report path computed
            ' above.
            sSQLFirstPart = sSQLFirstPart & " VALUES(1, '" & sVersion & "', '" & sReportPath
            ' Style 112 gives the date as yyyymmdd. Style 114 starts with hh:mi, VARCHAR(5) keeps
            ' just those five characters, and removing the colon leaves hhmm. For example, 14:05
            ' becomes 1405, which converts implicitly into the smallint ChTm.
            sSQLFirstPart = sSQLFirstPart & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            ' For the inserts, success is judged by RecordsAffected rather than by the call's
            ' return value. Zero rows raises an exception whose text comes from LRS(35210) with
            ' the SQL and the count.
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for OCR
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            ' SQL Server converts the strings 'True' and 'False' into bit values 1 and 0.
            sSQLFirstPart = sSQLFirstPart & " VALUES(1, 'OCR', 'False', 'True', 'False', 'False', 'True', 'Debiting', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Bankgirot (SE)
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            ' Outgoing formats get 'Remittance' as TypeOfPayment. FormatId values are fixed
            ' numbers, so a second run against the same table would violate the primary key.
            sSQLFirstPart = sSQLFirstPart & " VALUES(10, 'Bankgirot (SE)', 'True', 'False', 'False', 'False', 'True', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Miderel_DK_F2
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(14, 'Miderel DK Unitel', 'True', 'False', 'False', 'False', 'True', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Danske Bank kommasep (SE)
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            ' This outgoing format is the only one seeded with FormatHasReturnFiles set to False.
            sSQLFirstPart = sSQLFirstPart & " VALUES(30, 'Danske Bank kommasep', 'True', 'False', 'False', 'False', 'False', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Telepay ver. 2
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(33, 'Telepay ver. 2', 'True', 'False', 'False', 'False', 'True', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for FI Indbetalinger/SEK2
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            ' Incoming-only formats store an empty TypeOfPayment rather than NULL.
            sSQLFirstPart = sSQLFirstPart & " VALUES(41, 'FI Indbetalinger/SEK2', 'False', 'True', 'False', 'False', 'False', '', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for BGMax
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(74, 'BGMax', 'False', 'True', 'False', 'False', 'False', '', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Miderel fakturabetalningsservice (Plusgirot)
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(104, 'Miderel fakturabetalningsservice (Plusgirot)', 'True', 'False', 'False', 'False', 'True', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for Total In/Total BAS
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(105, 'Total In/Total In BAS, Miderel', 'False', 'True', 'False', 'False', 'False', '', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for SEB SISU
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(107, 'SEB SISU', 'True', 'False', 'False', 'False', 'True', 'Remittance', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for CREMUL
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            sSQLFirstPart = sSQLFirstPart & " VALUES(501, 'CREMUL', 'False', 'True', 'False', 'False', 'False', '', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Insert record into bbFormat for autodetect incoming files
            sSQLFirstPart = "INSERT INTO " & sBBDatabase & ".dbo.bbFormat(FormatId, FormatName, Outgoing, Incoming, DirectDebit, eInvoice, FormatHasReturnFiles, TypeOfPayment, ChDt, ChTm, ChUsr)"
            ' FormatId 996 is an incoming entry with return files enabled and no payment type.
            sSQLFirstPart = sSQLFirstPart & " VALUES(996, 'Autodetect incoming', 'False', 'True', 'False', 'False', 'True', '', "
            sSQLFirstPart = sSQLFirstPart & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & sUser & "')"

            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            'Update EFTInfo so that we know which version of eftbg.dll to be used
            '12.09.17 - Missing .dbo just after sSystemDatabase in the next line
            sSQLFirstPart = "UPDATE " & sSystemDatabase & ".dbo.EftInf SET EftVer = '" & sVersion & "', EftDbNm = '" & Left(sBBDatabase, 20) & "' WHERE PK = 2"
            ' EftDbNm receives at most the first 20 characters of the database name. A
            ' 25-character name is stored cut down to its first 20.
            oMyDal.SQL = sSQLFirstPart
            oMyDal.ExecuteNonQuery()
            ' Zero rows means no EftInf row with PK = 2 exists in the system database. This also
            ' raises an exception, even though the new database is already fully built.
            If oMyDal.RecordsAffected = 0 Then
                Throw New Exception("Visma_CreateBBDb" & LRS(35210, sSQLFirstPart, oMyDal.RecordsAffected.ToString))
            End If

            ' The flag is switched back before the connection is closed. Setting oMyDal to Nothing
            ' stops the Finally block from closing it a second time.
            oMyDal.TEST_UseCommitFromOutside = False
            oMyDal.Close()
            oMyDal = Nothing

            'OK outcome
            Visma_CreateBBDb = True

        Catch ex As Exception
            ' The False result is overwritten by the throw, so callers see failure only as an
            ' exception.
            Visma_CreateBBDb = False
            ' When a statement had been prepared, its full text is appended so the failing step
            ' can be identified.
            If Not EmptyString(sSQLFirstPart) Then
                Throw New Exception("Visma_CreateBBDb" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQLFirstPart)
            Else
                Throw New Exception("Visma_CreateBBDb" & vbCrLf & ex.Message)
            End If
        Finally
            ' On success oMyDal is already Nothing here. After a failure this is where the
            ' connection gets closed.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs the view script for one company against the database named by sDatabaseName, then
    ''' records lFrmNo in sBBDatabase's bbUpdatedViews. oMyDal is used only to read the version from
    ''' sVBSys. When sDatabaseName is empty, the script is still read and split, but nothing is
    ''' executed.
    ''' </summary>
    Public Function Visma_CreateBBFrmViews(ByRef oMyDal As valdeNia.DAL, ByVal sVBSys As String, ByRef sBBDatabase As String, ByRef lFrmNo As Long, ByVal sUID As String, ByVal sPWD As String, ByVal sInstance As String, Optional ByVal sDatabaseName As String = "") As Boolean
        Dim sBBFrmNoPath As String
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sMySQL As String
        Dim sCXDatabase As String
        Dim lCounter As Long
        Dim sLine As String
        Dim sVismaDBs() As String, sTmp() As String
        Dim iCntr1 As Integer
        Dim iBBFrmNo As Integer
        Dim sTmpBBFrmNo As String
        Dim sTmp2 As String
        Dim sConnectTmp As String



        ' Starts empty and is always set by one of the branches below before the script file is
        ' chosen.
        Dim sVbUsrVer As String = ("")
        Dim iCntr As Integer
        Dim oMyDal2 As valdeNia.DAL
        Dim sTmp3 As Object
        Dim bIsArrayEmpty As Boolean
        Dim iCntr3 As Integer

        Try
            ' DoEvents lets the wait cursor appear before the long-running file and SQL work
            ' starts.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Application.DoEvents()

            sTmp2 = ""
            ' The version is read from BB_UserAccView only when Visma_FindCXDatabase succeeds. If
            ' it fails, if the query fails, or if no row comes back, the version falls back to
            ' 5.20.0.
            If Visma_FindCXDatabase(oMyDal, sVBSys, sCXDatabase) Then
                'Find VbusVer from sVBSys.dbo.BB_UserAccView
                sMySQL = "SELECT VbusVer FROM " & sVBSys & ".dbo.BB_UserAccView"
                oMyDal.SQL = sMySQL
                If oMyDal.Reader_Execute Then
                    If oMyDal.Reader_HasRows = True Then
                        oMyDal.Reader_ReadRecord()
                        sVbUsrVer = oMyDal.Reader_GetString("VbusVer")
                    Else
                        sVbUsrVer = "5.20.0"
                    End If
                Else
                    sVbUsrVer = "5.20.0"
                End If
            Else
                sVbUsrVer = "5.20.0"
            End If

            ' Only the exact string 5.10.0 selects the _510 script. Any other value, for example
            ' 5.10.1 or the 5.20.0 fallback, selects _520.
            If sVbUsrVer = "5.10.0" Then
                'Get the View Script
                sBBFrmNoPath = My.Application.Info.DirectoryPath & "\Setup_Visma\Views_BB_Fnnnn_510.SQL"
            Else
                sBBFrmNoPath = My.Application.Info.DirectoryPath & "\Setup_Visma\Views_BB_Fnnnn_520.SQL"
            End If

            ' Both scripts are expected in a Setup_Visma folder next to the executable. A missing
            ' file raises the message built from LRS(35235) and LRS(35236).
            If oFs.FileExists(sBBFrmNoPath) Then
                oFile = oFs.OpenTextFile(sBBFrmNoPath, Scripting.IOMode.ForReading)
                sMySQL = ""

                ' Starting at -1 means the first GO line stores its batch at index 0.
                iCntr = -1
                Do While (Not oFile.AtEndOfStream)
                    sLine = oFile.ReadLine
                    ' After tabs are removed, a separator line must equal GO exactly. A line with
                    ' surrounding spaces or trailing text is appended as ordinary SQL. Text after
                    ' the last GO never becomes a batch, so the script must end each batch with
                    ' GO.
                    sLine = Replace(sLine, vbTab, "")
                    If sLine = "GO" Then
                        iCntr = iCntr + 1
                        ' The array grows by one slot per GO line, and Preserve keeps the batches
                        ' already stored.
                        ReDim Preserve sTmp(iCntr)
                        sTmp(iCntr) = sMySQL
                        sMySQL = ""
                    Else
                        ' Blank lines add nothing to the batch being built.
                        If Len(sLine) = 0 Then
                            'Do nothing
                        Else
                            'Just to avoid runtime error FUL
                            If Left$(LTrim(sLine), 2) = "--" Then
                                'Do nothing - it is a comment
                                sMySQL = sMySQL
                                'Just to avoid runtime error FUL
                            ElseIf Left$(LTrim(sLine), 2) = "/*" Then
                                'Do nothing - it is a comment
                                sMySQL = sMySQL
                            Else
                                'Remove SQL comments
                                If InStr(1, sLine, "--", CompareMethod.Text) > 0 Then
                                    ' Cuts the line at the first "--". For example, "  SELECT a --
                                    ' note" becomes "  SELECT a ", which is then trimmed and
                                    ' appended as " SELECT a".
                                    sLine = Left$(sLine, InStr(1, sLine, "--", CompareMethod.Text) - 1)
                                End If
                                'Build the statement
                                sMySQL = sMySQL & " " & Trim(sLine)
                            End If
                        End If
                    End If
                Loop

                ' The file is closed only on this path. A missing file goes straight to the
                ' exception instead.
                oFile.Close()
                oFs = Nothing
            Else
                ' A missing script aborts the function before any SQL runs.
                Throw New Exception(LRS(35235) & vbCrLf & LRS(35236) & " " & My.Application.Info.DirectoryPath & "\Setup_Visma")
            End If

            ' Clears any text left after the last GO, so an error message only quotes SQL that was
            ' actually sent.
            sMySQL = ""

            ' The array is passed to Array_IsEmpty through an Object variable and then assigned
            ' back. If no GO line was read, sTmp was never dimensioned.
            sTmp3 = sTmp
            bIsArrayEmpty = Array_IsEmpty(sTmp3)
            sTmp = sTmp3
            If Not bIsArrayEmpty Then
                ' With no target database name, no connection is opened and neither the batches
                ' nor the bbUpdatedViews update run.
                If Not EmptyString(sDatabaseName) Then
                    ' A separate connection to sDatabaseName is used here, so the views are
                    ' created in that database rather than on oMyDal.
                    oMyDal2 = ConnectToVismaBusinessDB(False, sConnectTmp, True, sDatabaseName)

                    For iCntr3 = 0 To UBound(sTmp)
                        'Execute SQL statement.
                        sMySQL = sTmp(iCntr3)

                        ' sMySQL holds the current batch, so the handler can quote its first 200
                        ' characters if it fails.
                        oMyDal2.SQL = sMySQL
                        ' A batch that reports failure raises an exception, so the remaining
                        ' batches and the bbUpdatedViews update are skipped.
                        If Not oMyDal2.ExecuteNonQuery Then
                            Throw New Exception(oMyDal2.ErrorMessage)
                        End If

                    Next iCntr3

                    ' Str puts a leading space before non-negative numbers, which Trim removes.
                    ' For example, 12 becomes " 12" and then "12".
                    sTmpBBFrmNo = Trim(Str(lFrmNo))
                    ' If the company number already exists, the UPDATE just writes back the same
                    ' value. Otherwise one row is inserted. Either way, exactly one row for lFrmNo
                    ' remains in bbUpdatedViews.
                    sMySQL = "IF EXISTS (SELECT * FROM " & sBBDatabase & _
                        ".dbo.bbUpdatedViews WHERE FrmNo = " & sTmpBBFrmNo & ") UPDATE " & _
                        sBBDatabase & ".dbo.bbUpdatedViews SET FrmNo = " & sTmpBBFrmNo & _
                        " WHERE FrmNo = " & sTmpBBFrmNo & " Else INSERT INTO " & _
                        sBBDatabase & ".dbo.bbUpdatedViews (FrmNo) VALUES(" & sTmpBBFrmNo & ")"

                    oMyDal2.SQL = sMySQL
                    oMyDal2.ExecuteNonQuery()
                End If
            End If

            ' Closes the second connection on the normal path. The Finally block does the same
            ' after an error.
            If Not oMyDal2 Is Nothing Then
                oMyDal2.Close()
                oMyDal2 = Nothing
            End If

            ' Restores the normal cursor on success. The handler resets it separately before
            ' rethrowing.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Application.DoEvents()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Visma_CreateBBFrmViews = False
            ' The message always carries the function name. The database name is added when one
            ' was given, and the current SQL is added, cut to its first 200 characters, when one
            ' was set.
            If Not EmptyString(sMySQL) Then

                If Not EmptyString(sDatabaseName) Then
                    Throw New Exception("ERR_Visma_CreateBBFrmViews" & vbCrLf & "1034: Error in the function: Visma_CreateBBFrmViews: " & vbCrLf & "Database: " & sDatabaseName & vbCrLf & ex.Message & vbCrLf & "sMySQL: " & Left(sMySQL, 200))
                Else
                    Throw New Exception("ERR_Visma_CreateBBFrmViews" & vbCrLf & "1034: Error in the function: Visma_CreateBBFrmViews: " & vbCrLf & ex.Message & vbCrLf & "sMySQL: " & Left(sMySQL, 200))
                End If
            ElseIf Not EmptyString(sDatabaseName) Then
                Throw New Exception("ERR_Visma_CreateBBFrmViews" & vbCrLf & "1034: Error in the function: Visma_CreateBBFrmViews: " & vbCrLf & "Database: " & sDatabaseName & vbCrLf & ex.Message)
            Else
                Throw New Exception("ERR_Visma_CreateBBFrmViews" & vbCrLf & "1034: Error in the function: Visma_CreateBBFrmViews: " & vbCrLf & ex.Message)
            End If
        Finally
            ' Runs on every exit, so the second connection is closed even when a batch fails.
            If Not oMyDal2 Is Nothing Then
                oMyDal2.Close()
                oMyDal2 = Nothing
            End If
        End Try
        ' Reached only when no exception occurred. The result is True even when no batch ran
        ' because sDatabaseName was empty or the script had no GO lines.
        Visma_CreateBBFrmViews = True

    End Function


  
End Module
