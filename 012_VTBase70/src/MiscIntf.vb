Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A plottable object manages the calculation and display of an indicator/system.
'''
''' Calling a new method, Dispose(), when the plottable is no longer needed,
''' is required to make sure you release all references mainatined with VT
''' objects.  This method is also called when we need to reinitialize the
''' plottable on a new symbol.
'''</summary>
<System.Runtime.InteropServices.Guid("678DA0E0-D923-4E93-B0B0-E4C4E2503F1D")> _
Public Interface INSPlottable

    ''' <summary>
    ''' ID assigned to each indicator.  For the standard indicators, numbers up to
    ''' 1000 are reserved by VT, other developers should use a number greater than 1000.
    ''' </summary>
    ReadOnly Property LibraryID() As Integer

    ''' <summary>
    ''' Boolean property that returns true if the indicator is a proprietary
    ''' indicator of the product and false otherwise.  For user added indicators,
    ''' this property should always be set to false.
    ''' </summary>
    ReadOnly Property Proprietary() As Boolean

    ''' <summary>
    ''' Boolean property that return true or false to tell whether the
    ''' indicator is enabled (i.e. should draw) or not.
    ''' </summary>
    Property Enabled() As Boolean

    ''' <summary>
    ''' usually a three letter abbreviation.  This is the name we display
    ''' on the students screen.  For example:  OBV for On Balance Indicator.
    ''' This coding standard should be applied to all properties listed here
    ''' which return a short name.
    '''</summary>
    ReadOnly Property ShortName() As String

    ''' <summary>
    ''' This is intended to be a brief description of what the indicator
    ''' represetns to the user.  It could be a short phrase.  Like moving
    ''' average, or measures the sharpness of the highs and lows.
    '''</summary>
    ReadOnly Property Abbreviation() As String

    ''' <summary>
    ''' This is a longer description about the indicator and how to
    ''' utilize the indicator for forecasting, trading, etc.  This description
    ''' is displayed in the information window of the indicator.
    '''</summary>
    ReadOnly Property Description() As String

    ''' <summary>
    ''' A short summary of the usage for the indicator or system.
    ''' </summary>
    ReadOnly Property Summary() As String

    ''' <summary>
    ''' Property which identifies if the plottable object can be applied
    ''' to entry signals, exit signals, or pyramid entries.
    ''' </summary>
    ReadOnly Property SignalsBased() As Boolean

    ''' <summary>
    ''' The number of parameters that are associated with the plottable.  This would
    ''' be the number of input that the user is allowed to change.
    '''</summary>
    Property NumParameters() As Integer

    ''' <summary>
    ''' Returns the parameter type (Integer, Float, Month, Day, etc.) for
    ''' a particular parameter.  A plottable maintains an array of parameters
    ''' starting a zero to the number of parameters minus one.
    '''</summary>
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    ''' <summary>
    ''' This response returns the parameter value for a specific parameter.  The
    ''' index of the parameter starts at zero and increase by one for each parameter.
    '''</summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' This method returns the respresentation of a parameter.  Some parameter types
    ''' require that the string representation differ from the floating value.  For
    ''' example, True/False is stored as one or zero, displayed as True or False.  
    ''' </summary>
    Property ParameterValueString(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' This method will always apply to constant parameters.  The constant will
    ''' never change, so it is coverted to a string from the value.  When the
    ''' paramter option is set to Varying over a range, we hold the min value,
    ''' the max value, and the increment nMin + i * nIncrement &lt;= nMax.
    '''
    ''' Never store a ConstantValueString in your system, always store the parameter
    ''' value (not to be confused with the value string).
    '''</summary>
    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' If the parameter is allowing optimization (multiple values possible), then
    ''' we use these methods to limit the values.  When the parameter value is allowed to
    ''' vary over a range the values nMin, nIncrement, nMax are different.  When
    ''' the parameter type is a list, this property is filled with the minimum
    ''' and maxmum of the values in the Month, Day, List.
    ''' </summary>
    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' These values are read only when ParameterOptimized is True. The values run nMin + i *
    ''' nIncrement for as long as they stay at or below nMax. For example, min 10, increment 5 and
    ''' max 30 give 10, 15, 20, 25 and 30, which is five runs. A zero increment would repeat nMin
    ''' without end.
    ''' </summary>
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' The upper end is inclusive: a value landing exactly on it is still used.
    ''' </summary>
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Step between optimized values. With min 2, max 10 and increment 3 the values are 2, 5 and 8;
    ''' 11 is dropped because it is above the max.
    ''' </summary>
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' The single value used when the parameter is not optimized. Persist this number, not
    ''' ParameterFixedValueString, which is only its display form.
    ''' </summary>
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' A minimum value to be displayed.  Variables that are stored as Single
    ''' but displayed as integers (i.e. the number of days used to calculate a
    ''' moving average) would limit the display values to starting no lower
    ''' than two.  Two because a moving average one, one of just today, is
    ''' pointless.  So two is the minimum value we display.
    ''' </summary>
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' Defines the maximum value to be displayed.  This value is inclusive.
    ''' </summary>
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' We use this method to retreive the set of values which contains names for the
    ''' values.  So you may have a CCI indicator that can run on monthly, daily, weekly
    ''' and intraday data.  With this option you would display a name for each of the
    ''' empty period to tell which periodicity the indicator should be drawn on.
    ''' </summary>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer

    ''' <summary>
    ''' Some indicators, such as the moving average, require the developer
    ''' to pick between an exponential mean and a standard mean.  There is
    ''' a check box on the indicator dialog which is labeled Exponential
    ''' Smoothing when checked uses explicit smoothing.
    '''
    ''' For most indicators, we set this to false.
    '''</summary>
    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' Often times, the indicator waits for a certain number of days before
    ''' initialing the values.  For example, you may need 30 days of data
    ''' before you get a valid day; then 50 days may be necessary for your
    ''' indicator to produce reasonable results.  WarmUpPeriod tells use how
    ''' many to discard.  Warmupperiod also has a parameter that returns the
    ''' maximum number of parameters used to determine the warm period.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    ''' <summary>
    ''' This function is called when the values for a particular parameter are
    ''' changed, or when a new symbol is clicked.  'ValidParams' provides a method of validating
    ''' the parameters against the data that already resides for this system.
    ''' </summary>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ''' <summary>
    ''' Returns the number of lines expected by this indicator.
    '''</summary>
    ReadOnly Property NumLines() As Integer

    ''' <summary>
    ''' Returns the name of the line for the specified line index.
    ''' </summary>
    ReadOnly Property LineName(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' Returns the default LineStyle for a particular line index.  The index values
    ''' range from 0 to the number of lines minus one.
    ''' </summary>
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' Default width for a line, indexed like LineStyleDefault from 0 to NumLines minus one.
    ''' </summary>
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short

    ''' <summary>
    ''' Returns the LineStyle for a particular line index.  When the user changes
    ''' the line style, then we will set the LineStyles property.  The index values
    ''' range from 0 to the number of lines minus one.
    ''' </summary>
    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' The current width is the user-set counterpart of LineWidthDefault and uses the same index
    ''' range.
    ''' </summary>
    Property LineWidth(ByVal nIndex As Integer) As Short

    ''' <summary>
    ''' Identifies how the values should be displayed.  Popular choices are
    ''' BarChart, CandleStickChart, CloseLineChart
    ''' </summary>
    ReadOnly Property PlotType() As enuPlotType

    ''' <summary>
    ''' This reset the variables on an indicator symbol change.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' The symbol used in the plottable.
    ''' </summary>
    ReadOnly Property Symbol() As String
    ''' <summary>
    ''' Country, Exchange and SymbolType pair with Symbol as the four values SetSymbol takes.
    ''' Together they name the series, because one base symbol can be listed on several exchanges or
    ''' in several countries.
    ''' </summary>
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ' 3.70 8/20/98
    ''' <summary>
    ''' This method returns 0 (zero) when a plottable is passed equal to one that
    ''' is calling the method thru the use of an interface.  The number returns less than
    ''' zero (-1) when the plottable has more parameters or when any input is larger.  It
    ''' returns greater than zero when the plottable has less parameters or it has at
    ''' least one parameter that is less.
    ''' </summary>
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer
    ReadOnly Property ShortNameParam() As String

    ' 4.50
    ''' <summary>
    ''' Dispose of the concrete classes used by the plotable and forece the release
    ''' of all series and lines.
    ''' </summary>
    Sub Dispose()
End Interface

''' <summary>
''' AN interface that can be used to exchange information with the viewpoint
''' data.
''' </summary>
<System.Runtime.InteropServices.Guid("9208D520-ABF9-481D-9CE2-F882A4AB0675")> _
Public Interface INSLoadSave

    ' load save virtual functions.
    ''' <summary>
    ''' Allows the indicator to run any code necessary for initializing itself with
    ''' VT.
    ''' </summary>
    Sub Initialize()

    ''' <summary>
    ''' Allows the indicator to run any code necessary for shutting down and clearing
    ''' the sessionState for the indicator.
    ''' </summary>
    Sub Terminate()

    ''' <summary>
    ''' Returns the name of the data vendor.
    ''' </summary>
    ReadOnly Property VendorName() As String

    ''' <summary>
    ''' Boolean value return true if the vendor service is readonly.  Most all
    ''' vendor services will need return a value of false as most vendors allow
    ''' adding symbols and updating existing symbols.  An example of a readonly
    ''' service might be a vendor service that offer National Economic Data.
    ''' </summary>
    ReadOnly Property [ReadOnly]() As Boolean

    ''' <summary>
    ''' Boolean value either true or false to tell whether the provider stores
    ''' its data in a series of directories or a single file.  (For example, a
    ''' single file would be dBase, we place all symbols in a single file.  For
    ''' text we would be stored in n different directores and each symbol would
    ''' have its own directory and file.) Additionally,
    ''' the individual symbol definition files of a directory based loadsave
    ''' object can have differents sets of fields (defined by the indicators their
    ''' belong to.)  Conversly, it is not possible for a non-directory based
    ''' loadsavelibrary to allow for symbols with different field sets.
    ''' </summary>
    ReadOnly Property DirectoryBased() As Boolean

    ''' <summary>
    ''' Hierarchy
    ''' 1) Each vendor can have one or more DB
    ''' 2) each db can have one or more lists
    ''' 3) each list can have one or more symbols
    '''
    ''' Loadsave providers should be able to return data for any of the three following
    ''' system defined symbol types:
    ''' Symbol     - example: MSFT, INTC
    ''' EconomicMeasure - ex: Gross Domestic
    ''' WeeklyIndex - ex: the dow, the nasdaq
    ''' </summary>
    Default ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean

    ''' <summary>
    ''' Returns the vendor symbol for the passed base symbol.
    ''' Vendors supporting multiple countries are resposible for assembling an
    ''' appropriate vendor symbol.
    '''
    ''' A period should be used to seperate the base symbol from the periodicity
    ''' identifier, if any.
    '''
    ''' The only time that the "EXCHANGE" parameter is expected to be filled in is
    ''' when a multilisted equity is passed to the version for vendors who
    ''' would delimit symbols according to the exchange they are trading on.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ''' <summary>
    ''' Insures that the format exists in the path provided.  When the information
    ''' is stored in a file, then the path is the full filename to its dBase or
    ''' MetaStock file.  When the directory is a list of symbols, then
    ''' the symbols are stored in a subdirectory.
    ''' </summary>
    Function ValidPath(ByVal sPath As String) As Boolean

    ''' <summary>
    ''' Referring to the hierarchy.  Returns the full path where the data of the
    ''' symbol is stored.
    '''</summary>
    ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Returns the number of bars loaded.
    ''' </summary>
    Function LoadData(ByVal sSymbol As String, _
                      ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, _
                      ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                      ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                      ByRef dLastUpdated As Date) As Integer

    ''' <summary>
    ''' Returns the number of bars saved to the file.
    ''' </summary>
    Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer


    ''' <summary>
    ''' The series is identified by the same symbol, country, exchange, type, path, periodicity and
    ''' compression arguments that FullPath takes. The caller must therefore pass the periodicity
    ''' and compression of the series to remove, not just the symbol.
    ''' </summary>
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal sPath As String, ByVal nProfileMode As enuProfileMode, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                     ByVal bRefresh As Boolean)
    ''' <summary>
    ''' Only a profile mode is given; no symbol, path or periodicity narrows it, so everything the
    ''' provider stores under that mode is in scope.
    ''' </summary>
    Sub DeleteAllData(ByVal nProfileMode As enuProfileMode)

    ''' <summary>
    ''' Returns a list of supported countries.
    ''' </summary>
    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)
    ''' <summary>
    ''' The list count is an Integer here, while GetCountries uses a Short. With Option Strict On, a
    ''' ByRef variable of a different numeric type is rejected, so declare each count with the type
    ''' its method uses.
    ''' </summary>
    Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' asCaption and anType describe the nNumFields fields, and avInfo holds their values for the
    ''' lNumSymbols symbols of sList. A directory based provider may give symbols different field
    ''' sets, so read nNumFields from each call instead of reusing an earlier one.
    ''' </summary>
    Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)
    ''' <summary>
    ''' The Boolean reports success; check it before relying on tSymbolInfo.
    ''' </summary>
    Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    ''' <summary>
    ''' Scoped by symbol type only, like GetLists and IsInstalled.
    ''' </summary>
    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns an interface to anohter LSL which implements the specified format.
    ''' The implementation of this interface allows the individual vendor-format
    ''' to be used with other services transparently.
    ''' </summary>
    Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave
End Interface

''' <summary>
''' A method for computing a statistical value based upon a risk/adjusted
''' value.
''' </summary>
<System.Runtime.InteropServices.Guid("E69AAB84-D0BE-475E-8998-2EFCB2F0D955")> _
Public Interface INSMeasure

    ''' <summary>
    ''' Short name for the expectancy.  The short name usually a three to five
    ''' character abbreviation for the measure.  For example, PFac for profit factor.
    ''' However, Optimal F, could be OptF.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Every expectancy has an official name.  This property returns the full
    ''' name of the expectancy.  For example, 'Optimal F' test of portfolio.
    ''' </summary>
    ReadOnly Property DisplayName() As String

    ''' <summary>
    ''' Each measure has a set of parameters.  This is an array of floating
    ''' value address by index.
    ''' </summary>
    Default Property Parameter(ByVal nParameter As Short) As Single

    ''' <summary>
    ''' If the value of the expectancy is greater then this threshold, then this
    ''' current selection is better.  If the value is less then the negative threshold,
    ''' then it is poor.  In between the selection is neutral.  If this is Unknown,
    ''' then the selection is neutral.
    ''' </summary>
    ReadOnly Property PositiveThreshold() As Single
    ''' <summary>
    ''' This is the lower edge of the neutral band whose upper edge is PositiveThreshold. A measure
    ''' below it rates poor, a measure between the two is neutral, and one above PositiveThreshold
    ''' is better.
    ''' </summary>
    ReadOnly Property NegativeThreshold() As Single

    ''' <summary>
    ''' Given a priceseries and an Indicators provider object,  computes a measure
    ''' as an absolute value (1.23) or as a percentage (.2132).  Return True when
    ''' the measure is a percentage.
    ''' </summary>
    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean

    ''' <summary>
    ''' Dispose of the measure.
    ''' </summary>
    Sub Dispose()
End Interface

''' <summary>
''' Provides methods to manipulating the mouse pointer.
''' </summary>
<System.Runtime.InteropServices.Guid("9FFC3D2D-A342-4013-83B1-181117B84A3A")> _
Public Interface INSMouse

    ''' <summary>
    ''' Turns the mouse pointer into a wait cursor to notify the user that
    ''' the application is busy.
    ''' </summary>
    Sub Busy()

    ''' <summary>
    ''' Returns the mouse pointer to its original value after a wait process
    ''' has completed.
    ''' </summary>
    Sub Done()

    ''' <summary>
    ''' Returns the mouse pointer to its default value.
    ''' </summary>
    Sub Reset()

    ''' <summary>
    ''' Must act like Busy, so a wait started with HourGlass is ended by Done in the same way.
    ''' </summary>
    Sub HourGlass() ' Alias for busy.

    ''' <summary>
    ''' Property assigned to the default value for the our mouse pointer.
    ''' </summary>
    Property DefaultMousePointer() As enuMousePointers

    ''' <summary>
    ''' The icon or cursor to be displayed as set in the Pointer property.
    ''' </summary>
    Property MouseIcon() As System.Windows.Forms.Cursor

    ''' <summary>
    ''' Property assigned to the current mouse pointer.
    ''' </summary>
    Property Pointer() As enuMousePointers

    ''' <summary>
    ''' Boolean property us to notify the caller if the mouse pointer is in a 
    ''' state of doing a drag and drop.
    ''' </summary>
    Property Dragging() As Boolean

    ''' <summary>
    ''' Boolean property set by the caller to tell use when a drop can be executed.
    ''' </summary>
    Property DropSupported() As Boolean

    ''' <summary>
    ''' Method that allows the caller to be notified of change notification.
    ''' </summary>
    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)

    ''' <summary>
    ''' Method that removes the caller's requeste for change notification.
    ''' </summary>
    Sub RemoveNotify(ByVal sKey As String)
End Interface

''' <summary>
''' Requires that the two properites be added to all forms that can be notified
''' of change in the mouse.
''' </summary>
<System.Runtime.InteropServices.Guid("60BC876F-2FE1-41B5-952F-D9297A59C07F")> _
Public Interface INSMouseCB

    ''' <summary>
    ''' When the mouse pointer changes value (busy to wait, default, etc)
    ''' each VT Form on the screen gets this notification.  This allows for
    ''' the forms themselves to set the default cursor for that VT forM.
    ''' </summary>
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface

''' <summary>
''' Each of the two properties, MousePointer and MouseIcon, are required
''' to have in order to implement the interface INSMouseCB.
''' </summary>
<System.Runtime.InteropServices.Guid("FE8D21BF-C9CE-4370-8D8B-83C027121142")> _
<System.CLSCompliant(False)> _
Public Interface INSMouseForm

    ''' <summary>
    ''' Causes MousePointer to display the different shapes of the mouse pointer.
    ''' </summary>
    Property MousePointer() As enuMousePointers

    ''' <summary>
    ''' The properity is attached to the form so that when a move is initiated by
    ''' the user's mouse, the cursor from the source can be held and set by the
    ''' target.
    ''' </summary>
    Property MouseIcon() As stdole.IPictureDisp
End Interface

''' <summary>
''' The stored settings of a plottable: its parameter values and types and the
''' color, style and width of its lines.
''' </summary>
<System.Runtime.InteropServices.Guid("EAEE9F26-7293-44AB-883B-4379372A8314")> _
Public Interface INSPlottableSettings

    ''' <summary>
    ''' Whole-array form of the stored parameter values. The single-index properties below are the
    ''' one-element forms of the matching arrays. Parameter arrays are indexed from 0 to
    ''' NumParameters minus one.
    ''' </summary>
    ReadOnly Property ArrParameterValue() As Single()
    ''' <summary>
    ''' String forms are kept apart from the values because some types, such as True/False, store 1
    ''' or 0 but display as words.
    ''' </summary>
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ''' <summary>
    ''' Line arrays are indexed from 0 to NumLines minus one, and the color, style and width arrays
    ''' stay in step for the same line. Colors are plain Integer values, not System.Drawing.Color.
    ''' </summary>
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short
End Interface

''' <summary>
''' A plottable object manages the calculation and display of a stopinfo.
''' Two dimensions add to the amount of information known about a stop;
''' each stop has its own plottable.
''' </summary>
<System.Runtime.InteropServices.Guid("729FE8FF-C2D4-479B-A4C1-BED30EFAF93B")> _
Public Interface INSStopInfo

    ''' <summary>
    ''' Each stop is itself an INSPlottable, so its parameters and lines come through the same
    ''' interface as an indicator's. The per-stop properties below take nStop for the stops added
    ''' here, which NumStops counts.
    ''' </summary>
    Function AddStop(ByVal oStop As INSPlottable) As Integer

    ''' <summary>
    ''' Get number of stops currently added to this.
    ''' </summary>
    ReadOnly Property NumStops() As Integer

    ''' <summary>
    ''' Provide this property to alow the caller a systematic access
    ''' to all stops to be implemented.
    ''' </summary>
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean

    ''' <summary>
    ''' Provide this property to alow the caller a systematic access
    ''' to all stops to be implemented.
    ''' </summary>
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions

    ''' <summary>
    ''' Provide this property to alow the caller a systematic access
    ''' to all stops to be implemented.
    ''' </summary>
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit

    ''' <summary>
    ''' Provide this property to alow the caller a systematic access
    ''' to all stops to be implemented.
    ''' </summary>
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer

    ''' <summary>
    ''' Provide this property to alow the caller a systematic access
    ''' to all stops to be implemented.
    ''' </summary>
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
End Interface
