' Holds database and server endpoints as string constants, so a caller picks an environment by
' choosing which constant to pass. Most are SQL Server connection strings joined from key=value
' segments. All of those set Connection Timeout=0, which makes opening a connection wait without
' limit. Three are Snowflake connection strings, and the last group are bare hosts or host:port
' pairs for code that builds its own connection text. Being Const, the values are fixed at build
' time and cannot come from configuration at run time.
Namespace GalroRix
Public Class Str_Conexiones
    ''' <summary>
    ''' Each segment keeps its own trailing semicolon because the pieces are joined with &amp; and
    ''' no separator is added. The space after each password's semicolon is only whitespace before
    ''' the next key.
    ''' </summary>
    Public Const DESARROLLO_PELRAVEL_CORE As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=PELRAVEL_CORE;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' Same catalog, port and login as DESARROLLO_PELRAVEL_CORE; only Data Source differs, given as
    ''' a DNS name rather than a numeric address.
    ''' </summary>
    Public Const PRODUCCION_PELRAVEL_CORE As String =
                "Data Source=dbserver01.example,5033;" &
                "Initial Catalog=PELRAVEL_CORE;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' This points to a different server from PRODUCCION_PELRAVEL_CORE but uses the same catalog
    ''' name.
    ''' </summary>
    Public Const PRODUCCION_TIERRA As String =
                "Data Source=dbserver02.example,5033;" &
                "Initial Catalog=PELRAVEL_CORE;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' LocalDB attaches the .mdf file from |DataDirectory|, which ADO.NET replaces with the
    ''' application's data directory. Integrated Security signs in as the current Windows account,
    ''' so no user or password is given.
    ''' </summary>
    Public Const LOCAL_PELRAVEL_CORE As String =
                "Data Source=(LocalDb)\v12.0;" &
                "AttachDbFilename=|Datadirectory|\PELRAVEL_CORE.mdf;" &
                "Integrated Security=True;" &
                "Connection Timeout=0"

    ''' <summary>
    ''' Same server as DESARROLLO_PELRAVEL_CORE but on master, so queries run in master unless they
    ''' name another database.
    ''' </summary>
    Public Const DESARROLLO As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=master;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' PROMOSIM_PRODUCCION and PROMOSIM_PRODUCCION_PR share server and login and differ only in
    ''' Initial Catalog.
    ''' </summary>
    Public Const PROMOSIM_PRODUCCION As String =
                "Data Source=192.168.2.198,5033;" &
                "Initial Catalog=promosim_tns;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<PROMOSIM_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const PROMOSIM_PRODUCCION_PR As String =
                "Data Source=192.168.2.198,5033;" &
                "Initial Catalog=promosim_pr;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<PROMOSIM_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' Same catalog as PROMOSIM_PRODUCCION but on the development server with that server's login;
    ''' the ANALYZING pair below follows the same production and development split.
    ''' </summary>
    Public Const PROMOSIM_DESARROLLO As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=promosim_tns;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const ANALYZING_PRODUCCION As String =
                "Data Source=192.168.2.198,5033;" &
                "Initial Catalog=analyzing_promotions;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<PROMOSIM_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const ANALYZING_DESARROLLO As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=analyzing_promotions;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' SIMMIX_DESARROLLO is identical to DESARROLLO, and SIMMIX_PRODUCCION is identical to
    ''' MSIWEB_PRODUCCION, so each pair reaches the same master database.
    ''' </summary>
    Public Const SIMMIX_DESARROLLO As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=master;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const SIMMIX_PRODUCCION As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=master;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' The PORTUGAL pair differs only in Data Source, and both open 4wmPORTUGAL.
    ''' </summary>
    Public Const SIMMIX_PORTUGAL_PRODUCCION As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmPORTUGAL;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const SIMMIX_PORTUGAL_DESARROLLO As String =
                "Data Source=192.168.2.196,5033;" &
                "Initial Catalog=4wmPORTUGAL;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' The MSIWEB_PRODUCCION constants share one server and login and differ only in Initial
    ''' Catalog; this one opens master.
    ''' </summary>
    Public Const MSIWEB_PRODUCCION As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=master;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"
    Public Const MSIWEB_PRODUCCION_4wm_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wm_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"
    Public Const MSIWEB_PRODUCCION_2wm_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=2wm_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"
    Public Const MSIWEB_PRODUCCION_4wmIXVIVAN_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmIXVIVAN_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"
    Public Const MSIWEB_PRODUCCION_4wmVELTADEX_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmVELTADEX_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' Its catalog is 4wmPORTUGAL, with no _2012 suffix, so the string equals
    ''' SIMMIX_PORTUGAL_PRODUCCION.
    ''' </summary>
    Public Const MSIWEB_PRODUCCION_4wmPORTUGAL_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmPORTUGAL;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const MSIWEB_PRODUCCION_4wmTOYOTACAN_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmTOYOTACAN_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    Public Const MSIWEB_PRODUCCION_4wmVO_2012 As String =
                "Data Source=192.168.2.195,5033;" &
                "Initial Catalog=4wmVO_2012;" &
                "Persist Security Info=True;" &
                "User ID=sa;" &
                "Password=<SQL_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' Uses its own SQL login instead of sa and gives no port, so the client's default port
    ''' applies.
    ''' </summary>
    Public Const AZURE_TORDEMEX As String =
                "Data Source=azuresql.example;" &
                "Initial Catalog=base;" &
                "Persist Security Info=True;" &
                "User ID=msicore;" &
                "Password=<AZURE_PASSWORD>; " &
                "Connection Timeout=0"

    ''' <summary>
    ''' This is one multi-line literal, so its line breaks and indentation sit inside the value
    ''' between keys. Unlike the rest it sets Persist Security Info=False, which keeps the password
    ''' out of ConnectionString once a connection is open.
    ''' </summary>
    Public Const TIERRA As String =
                "Data Source=192.168.2.202,5033;
                                                 Initial Catalog=PELRAVEL_DELIVERIES;
                                                 Persist Security Info=False;
                                                 User ID=sa;
                                                 Password=<SQL_PASSWORD>; 
                                                 Connection Timeout=0"

    ''' <summary>
    ''' The three Snowflake strings share account, host and warehouse and differ in user, password
    ''' and role, and the role decides what the session may do. This one signs in as DEVUSER under
    ''' DEV_ROLE.
    ''' </summary>
    Public Const PRODUCCION_SNOWFLAKE As String =
                "account=<SNOWFLAKE_ACCOUNT>;host=<SNOWFLAKE_ACCOUNT>.west-europe.azure.snowflakecomputing.com;user=DEVUSER;password=<SNOWFLAKE_DEV_PASSWORD>;warehouse=COMPUTE_WH;role=DEV_ROLE"

    Public Const DESARROLLO_SNOWFLAKE As String =
                "account=<SNOWFLAKE_ACCOUNT>;host=<SNOWFLAKE_ACCOUNT>.west-europe.azure.snowflakecomputing.com;user=TESTUSER;password=<SNOWFLAKE_TEST_PASSWORD>;warehouse=COMPUTE_WH;role=TEST_ROLE"

    ''' <summary>
    ''' Signs in as adminuser under the SYSADMIN role.
    ''' </summary>
    Public Const ADMINISTRATOR_SNOWFLAKE As String =
                "account=<SNOWFLAKE_ACCOUNT>;host=<SNOWFLAKE_ACCOUNT>.west-europe.azure.snowflakecomputing.com;user=adminuser;password=<SNOWFLAKE_ADMIN_PASSWORD>;warehouse=COMPUTE_WH;role=SYSADMIN"

    ''' <summary>
    ''' The OLAP constants carry host:port, which fits a Data Source value such as the one
    ''' AnalysisServicesHelper builds, and the port is kept there. SIMMIX and TIERRA use a different
    ''' port from CORE.
    ''' </summary>
    Public Const SERVIDOR_OLAP_SIMMIX As String = "192.168.2.190:2384"
    Public Const SERVIDOR_OLAP_TIERRA As String = "192.168.2.202:2384"
    Public Const SERVIDOR_OLAP_CORE As String = "192.168.2.196:2383"
    ''' <summary>
    ''' The SERVIDOR_PRODUCCION, DESARROLLO and PROMOSIM hosts match the Data Source hosts of the
    ''' connection strings above, so moving a server means changing both.
    ''' </summary>
    Public Const SERVIDOR_PRODUCCION As String = "192.168.2.195"
    Public Const SERVIDOR_DESARROLLO As String = "192.168.2.196"
    Public Const SERVIDOR_PROMOSIM As String = "192.168.2.198"
    ''' <summary>
    ''' No connection string in this class uses this host.
    ''' </summary>
    Public Const SERVIDOR_AS400 As String = "192.168.2.223"
    ''' <summary>
    ''' Same host as the Data Source of AZURE_TORDEMEX.
    ''' </summary>
    Public Const SERVIDOR_AZURE_TORDEMEX As String = "azuresql.example"

End Class
End Namespace
