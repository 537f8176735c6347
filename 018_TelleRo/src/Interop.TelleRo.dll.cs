/*
 * Declares integer enumerations for COM interop; all but the server index carry an explicit Guid
 * attribute that fixes their COM type identity.
 */
namespace TelleRo
{
	using System;
	using System.Runtime.InteropServices;
	
	[Guid("D2515CFE-4210-492F-BFBE-C5BB20F65FD2")]
	public enum enumPrefsPage
	{
		/// <summary>
		/// The -1 member lies below the zero-based range, and prefsMAX equals the number of pages
		/// from prefsGeneral (0) through prefsDOM (14), which is 15.
		/// </summary>
		prefsILG = -1,
		prefsGeneral = 0x00000000,
		prefsL2 = 0x00000001,
		prefsOrderEntry = 0x00000002,
		prefsOpenOrders = 0x00000003,
		prefsOrderBook = 0x00000004,
		prefsPositions = 0x00000005,
		prefsWatchlist = 0x00000006,
		prefsAlerts = 0x00000007,
		prefsOptChain = 0x00000008,
		prefsHotKeys = 0x00000009,
		prefsSounds = 0x0000000a,
		prefsBasket = 0x0000000b,
		prefsForex = 0x0000000c,
		prefsMat = 0x0000000d,
		prefsDOM = 0x0000000e,
		prefsMAX = 0x0000000f,
	}
	
	[Guid("8F6EA0D3-79AF-4513-AA8D-98150D4EC7BD")]
	public enum enumSecurityType
	{
		/// <summary>
		/// stMAX is 4, the count of types 0 through 3, so a valid value v satisfies 0 &lt;= v &lt;
		/// stMAX.
		/// </summary>
		stILG = -1,
		stEquity = 0x00000000,
		stFuture = 0x00000001,
		stOption = 0x00000002,
		stForex = 0x00000003,
		stMAX = 0x00000004,
	}
	
	public enum enumServerIndex
	{
		/// <summary>
		/// siMAX (3) equals the count of the three server entries indexed from zero.
		/// </summary>
		siILG = -1,
		siQuotes = 0x00000000,
		siPerms = 0x00000001,
		siOrders = 0x00000002,
		siMAX = 0x00000003,
	}
	
	[Guid("A419FD16-FA02-4AB4-9A65-B3942008880A")]
	public enum enumStopMethod
	{
		smILG = -1,
		smDefault = 0x00000000,
		smTradeThrough = 0x00000001,
		smMAX = 0x00000002,
	}
	
	[Guid("A419FD16-FA02-4AB4-9A65-B3942008880B")]
	public enum enumTimeZone
	{
		tzEastern = 0x00000000,
		tzLocal = 0x00000001,
	}
	
	[Guid("670D724F-DA8C-4366-A39B-82F662340C62")]
	public enum enumVerInfoFlags
	{
		/// <summary>
		/// Each value is a distinct bit, so flags combine with bitwise OR; vifName | vifPath gives
		/// 9.
		/// </summary>
		vifName = 0x00000001,
		vifVersion = 0x00000002,
		vifDate = 0x00000004,
		vifPath = 0x00000008,
	}
}
