Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("pmXLSRanking.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Column containing the date value that is used to match the symbol&apos;s price date..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_DATE_COLUMN() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_DATE_COLUMN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name of the Excel file that contains the ranking values..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_FILE_NAME() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_FILE_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Should this ranking value be sorted in descending sort.
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_RANK_HIGH_TO_LOW() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_RANK_HIGH_TO_LOW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to For this value, symbol will be filtered out.  If low values sort best, symbols will be filtered out that have a value greater than this number.  If high values best, symbols will be filtered out that have a value less than this limit.  Price data oriented criterion may be used.  Number should be greater than zero..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_RANK_VALUE_LIMIT() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_RANK_VALUE_LIMIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Column containing the rank value..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_RANKING_COLUMN() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_RANKING_COLUMN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Column containing the symbol value..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_DESC_SYMBOL_COLUMN() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_DESC_SYMBOL_COLUMN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to load: {0}..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_UNABLE_TO_LOAD() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_UNABLE_TO_LOAD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to process: {0}..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_UNABLE_TO_PROCESS() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_UNABLE_TO_PROCESS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file does not exist: {0}.
        '''</summary>
        Friend ReadOnly Property STR_PARAM_XLS_NAME_DOES_NOT_EXIST() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_XLS_NAME_DOES_NOT_EXIST", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parameter FileName must be entered..
        '''</summary>
        Friend ReadOnly Property STR_PARAM_XLS_NAME_MISSING() As String
            Get
                Return ResourceManager.GetString("STR_PARAM_XLS_NAME_MISSING", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import ranking values from an Excel sheet.  This object will execute on the close of the first bar of trading the next day.  To execute using values from the current day, please use XLSRankingX instead..
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_DESC_XLS_RANKING_IMPORT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_DESC_XLS_RANKING_IMPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to XLS Ranking Import.
        '''</summary>
        Friend ReadOnly Property STR_STRATEGY_NAME_XLS_RANKING_IMPORT() As String
            Get
                Return ResourceManager.GetString("STR_STRATEGY_NAME_XLS_RANKING_IMPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to access a needed Zip Component. You need to verify the location of the Chilkatdotnet4.dll file..
        '''</summary>
        Friend ReadOnly Property STR_ZIP_COMPONENT_ACCESS() As String
            Get
                Return ResourceManager.GetString("STR_ZIP_COMPONENT_ACCESS", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
