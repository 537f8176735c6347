using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using NanexxTypesAPI;
using VTBase70;
using VTUtility70;
using VTVendorUtils70;
using VTWeb70;

internal class Symbol
{
	private int mnClientId;
	private int mnServerId;
	private ServerSymbol moServerSymbol;
	private string msKey;
	private string msSymbolId;
	private enuSymbolType mnType;
	private string msCountry;
	private string msExchange;
	private string msVendorSymbolId;
	private string msOmniDataSymbolId;
	private enuExchanges mnServerExchange;

	// Fields associated to the information that needs to be updated when
	// a field marked as mLastSale = true is received
	private int mnRequestFieldsMask;
	private bool mbInvalid;
	private byte mbyCurrentInterest;
	private bool mbStatsPending;
	private bool mbStatsCompleted;

	// Stores the time this symbol's session has opened
	private TimeSpan mtSessionOpen;
	// Stores the time this symbol's session has closed
	private TimeSpan mtSessionClose;

	// Store the time this symbol was disabled.
	private DateTime mdInterestDeletedTime;
	// Flag used to generate reconects to the server for those symbols that
	// could be subscribed from other clients and could need to get back an
	// interest declaration.
	private bool mbGeneratedServerReconnect;

	// List of ILastSale
	private Dictionary<int, ILastSaleSubscriber> mlistSubscribers;

	// Lock to access all the fields that can be modified
	private CNSLock mlockData;

	public Symbol(
		int nClientId,
		string sKey,
		string sSymbolId,
		string sVendorSymbolId,
		string sOmniDataSymbolId,
		string sCountry,
		string sExchange,
		enuSymbolType nSymbolType)
	{
		msKey = sKey;
		msSymbolId = sSymbolId;
		mnType = nSymbolType;
		msCountry = sCountry;
		msExchange = sExchange;
		msVendorSymbolId = sVendorSymbolId;
		msOmniDataSymbolId = sOmniDataSymbolId;
		mnServerExchange = enuExchanges.enuInvalid;
		mnClientId = nClientId;
		mbInvalid = false;

		// Use the default values in this case, since the Packet Data
		// doesn't have an open or close session
		mtSessionOpen = new TimeSpan(0, 0, 0);
		// The default session ends at 23:59, not midnight, so the whole day falls between open and
		// close.
		mtSessionClose = new TimeSpan(23, 59, 0);

		mdInterestDeletedTime = DateTime.MinValue;

		// Interest and stats flags go through this lock; the other settable fields are plain reads
		// and writes.
		mlockData = new CNSLock("", "DataLock_" + sSymbolId, 10000);

		mlistSubscribers = new Dictionary<int, ILastSaleSubscriber>();
	}

	public int ClientId
	{
		get { return mnClientId; }
	}

	public string Key
	{
		get { return msKey; }
	}

	public string SymbolId
	{
		get { return msSymbolId; }
	}

	public string Exchange
	{
		get { return msExchange; }
	}

	public string Country
	{
		get { return msCountry; }
	}

	public enuSymbolType Type
	{
		get { return mnType; }
	}

	public string VendorSymbolId
	{
		get { return msVendorSymbolId; }
	}

	public string OmniDataSymbolId
	{
		get { return msOmniDataSymbolId; }
	}

	public int ServerId
	{
		get { return mnServerId; }
		set { mnServerId = value; }
	}

	public ServerSymbol ServerSymbol
	{
		get { return moServerSymbol; }
		set { moServerSymbol = value; }
	}

	public enuExchanges ServerExchange
	{
		get { return mnServerExchange; }
		set { mnServerExchange = value; }
	}

	public byte CurrentInterest
	{
		get
		{
			mlockData.AcquireReaderLock();
			try
			{
				return mbyCurrentInterest;
			}
			finally
			{
				mlockData.ReleaseReaderLock();
			}
		}

		set
		{
			mlockData.AcquireWriterLock();
			try
			{
				mbyCurrentInterest = value;
			}
			finally
			{
				mlockData.ReleaseWriterLock();
			}
		}
	}

	public bool Invalid
	{
		get { return mbInvalid; }
		set { mbInvalid = value; }
	}

	public int RequestFieldsMask
	{
		get { return mnRequestFieldsMask; }
		set { mnRequestFieldsMask = value; }
	}

	public bool GeneratedServerReconnect
	{
		get { return mbGeneratedServerReconnect; }
		set { mbGeneratedServerReconnect = value; }
	}

	public bool StatsPending
	{
		get
		{
			mlockData.AcquireReaderLock();
			try
			{
				return mbStatsPending;
			}
			finally
			{
				mlockData.ReleaseReaderLock();
			}
		}

		set
		{
			mlockData.AcquireWriterLock();
			try
			{
				mbStatsPending = value;
			}
			finally
			{
				mlockData.ReleaseWriterLock();
			}
		}
	}

	// Returns true if a valid STATS_RESPONSE was received for this symbol
	public bool StatsCompleted
	{
		get
		{
			mlockData.AcquireReaderLock();
			try
			{
				return mbStatsCompleted;
			}
			finally
			{ 
				mlockData.ReleaseReaderLock();
			}
		}

		set
		{
			mlockData.AcquireWriterLock();
			try
			{
				mbStatsCompleted = value;
			}
			finally
			{
				mlockData.ReleaseWriterLock();
			}
		}
	}

	public TimeSpan SessionOpen
	{
		get { return mtSessionOpen; }
		set { mtSessionOpen = value; }
	}

	public TimeSpan SessionClose
	{
		get { return mtSessionClose; }
		set { mtSessionClose = value; }
	}

	public DateTime InterestDeletedTime
	{
		get { return mdInterestDeletedTime; }
		set { mdInterestDeletedTime = value; }
	}

	public static string MakeKey(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
	{
		// The key joins symbol, country, exchange and the numeric type with ';', e.g.
		// "ES;US;CME;2" for type value 2. A ';' inside a part could make two keys equal.
		return sSymbol + ";" + sCountry + ";" + sExchange + ";" + (int)nSymbolType;
	}

	public void AddSubscriber(int nId, ILastSaleSubscriber subscriber)
	{
		// Adding an id that is already present throws; removing an unknown id does nothing.
		mlistSubscribers.Add(nId, subscriber);
	}

	public void RemoveSubscriber(int nId)
	{
		mlistSubscribers.Remove(nId);
	}

	/// <summary>
	/// A null client skips both the client and all dependent subscribers.
	/// </summary>
	public void PublishFields(
		IOTRealTimeClient oClient,
		int nSymbolId,
		Int16 nNumFields,
		enuField[] anTradeFieldIds,
		object[] aoTradeFieldValues,
		bool bCorrection)
	{
		if ( oClient == null )
		{
			return;
		}

		oClient.OnFieldChange(
			nSymbolId,
			nNumFields,
			anTradeFieldIds,
			aoTradeFieldValues,
			bCorrection);

		// This loop enables each subscriber to notify its subscribers, too
		foreach (ILastSaleSubscriber subscriber in mlistSubscribers.Values)
		{
			subscriber.NotifyFields(
				oClient,
				nNumFields,
				anTradeFieldIds,
				aoTradeFieldValues,
				bCorrection);
		}
	}
}

internal class ContinuousContractData
{
	// Begin dates of the data requests (ie: start date in OAD)
	private DateTime mdStartDate;

	// End dates of the data requests (ie: end date in OAD)
	private DateTime mdEndDate;

	// Structures with contract info (ie. Symbol, Interval Start/End).
	// This list is kept ordered from last expiration (highest index) to
	// oldest expiration (lower index).
	private List<FutureContractInfo> mlistContracts;

	// List of data requests from which the current data is comming from. Used to
	// synchronize notification.
	private Dictionary<int, DataRequest> mlistDataRequests;
	private CNSLock mDataRequestsLock;

	// Data
	private TypeBarInfo[] matBars;
	private int mnNumBars;
	private CNSLock mBarsLock;

	public ContinuousContractData(enuPeriodicity nPeriodicity, int nCompression, DateTime dStartDate, DateTime dEndDate)
	{
		mdStartDate = dStartDate;
		mdEndDate = dEndDate;

		mlistContracts = new List<FutureContractInfo>();

		mlistDataRequests = new Dictionary<int, DataRequest>();
		mDataRequestsLock = new CNSLock("", "DataRequestsLock", 10000);

		// Initial capacity; NotifyHistory grows it in steps of 500.
		matBars = new TypeBarInfo[500];
		mBarsLock = new CNSLock("", "BarsLock", 10000);
	}

	/// <summary>
	/// This overload leaves the start date at DateTime.MinValue until StartDate is set, so no bar
	/// is filtered out by date.
	/// </summary>
	public ContinuousContractData(enuPeriodicity nPeriodicity, int nCompression)
	{
		mlistContracts = new List<FutureContractInfo>();

		mlistDataRequests = new Dictionary<int, DataRequest>();
		mDataRequestsLock = new CNSLock("", "DataRequestsLock", 10000);

		matBars = new TypeBarInfo[500];
		mBarsLock = new CNSLock("", "BarsLock", 10000);
	}
	public DateTime StartDate
	{
		get { return mdStartDate; }
		set { mdStartDate = value; }
	}

	public DateTime EndDate
	{
		get { return mdEndDate; }
		set { mdEndDate = value; }
	}

	public List<FutureContractInfo> Contracts
	{
		get { return mlistContracts; }
		set { mlistContracts = value; }
	}

	public void AddDataRequest(DataRequest request)
	{
		mDataRequestsLock.AcquireWriterLock();
		try
		{
			// Every request must be added before any of them completes; otherwise the pending
			// count can reach zero early and a partial series is sent. A duplicate Id throws.
			mlistDataRequests.Add(request.Id, request);
		}
		finally
		{
			mDataRequestsLock.ReleaseWriterLock();
		}
	}

	public void NotifyHistory(IOTRealTimeClient client, int nClientId, DataRequest request)
	{
		bool bValidData;
		bool bContinuousContract;
		FutureContractInfo contractInfo;

		// For a plain symbol every received bar is kept; only continuous contracts are filtered
		// against the contract list.
		bContinuousContract = modFuturesUtils.IsContinuousContract(request.Symbol.SymbolId);

		// The writer lock is released before DataRequestCompleted, which takes the request lock
		// and then a reader lock on the bars.
		mBarsLock.AcquireWriterLock();
		try
		{
			for (int i = 0; i < request.NumBarsReceived; i++)
			{
				// If this is a continuous contract, only copy those
				// bars that contain valid data
				if (!bContinuousContract)
				{
					bValidData = true;
				}
				else
				{
					// Get the contract based on the date just read
					contractInfo = RTUtils.GetContractForDate(
						mlistContracts,
						request.Date[i]);

					// A bar is kept only when the contract valid on its date is the one this
					// request asked for; a date with no matching contract drops the bar, which
					// keeps overlapping contracts from doubling dates.
					bValidData = contractInfo != null &&
						contractInfo.Symbol == request.Symbol.SymbolId;
				}

				if (bValidData)
				{
					// The buffer grows by 500 slots at a time, for example 500 to 1000 when bar
					// 501 arrives, so the counter never indexes past the end.
					if (mnNumBars >= matBars.Length)
					{
						Array.Resize(ref matBars, mnNumBars + 500);
					}

					matBars[mnNumBars].dDate = request.Date[i];
					matBars[mnNumBars].tQuote.fOpen = request.Open[i];
					matBars[mnNumBars].tQuote.fHigh = request.High[i];
					matBars[mnNumBars].tQuote.fLow = request.Low[i];
					matBars[mnNumBars].tQuote.fClose = request.Close[i];
					matBars[mnNumBars].tQuote.fVolume = request.Volume[i];

					mnNumBars++;
				}
			}
		}
		finally
		{
			mBarsLock.ReleaseWriterLock();
		}

		// Runs even when no bar was kept, so the request still counts as finished.
		DataRequestCompleted(client, nClientId, request);
	}

	public void NotifyHistoryError(IOTRealTimeClient client, int nClientId, DataRequest request)
	{
		DataRequestCompleted(client, nClientId, request);
	}

	private void DataRequestCompleted(IOTRealTimeClient client, int nClientId, DataRequest request)
	{
		double[] adDates = null;
		float[] afOpens = null;
		float[] afHighs = null;
		float[] afLows = null;
		float[] afCloses = null;
		float[] afVolumes = null;
		float[] afOpenInterests = null;

		int nNumBarsToReport = 0;

		mDataRequestsLock.AcquireWriterLock();
		try
		{
			// Remove the request just completed
			mlistDataRequests.Remove(request.Id);

			// If there are still requests in-flight, just return
			if ( mlistDataRequests.Count > 0 )
			{
				return;
			}
		}
		finally
		{
			mDataRequestsLock.ReleaseWriterLock();
		}

		// This is the last request, so notify the ContinuousContract subscribers
		// of the whole contract data, since this is more efficient that notiftying
		// each one individually
		mBarsLock.AcquireReaderLock();
		try
		{
			// Prepare data arrays for subscribers
			adDates = new double[mnNumBars];
			afOpens = new float[mnNumBars];
			afHighs = new float[mnNumBars];
			afLows = new float[mnNumBars];
			afCloses = new float[mnNumBars];
			afVolumes = new float[mnNumBars];
			// Open interest is never filled, so every element stays 0.
			afOpenInterests = new float[mnNumBars];

			// Ordering relies on TypeBarInfo's own comparison; bars arrive per request, so without
			// this sort the series from several contracts would be out of date order when sent.
			Array.Sort(matBars, 0, mnNumBars);

			for (int i = 0; i < mnNumBars; ++i)
			{
				// Do not loose the data between the start date and whatever
				// is left over in some requested segment
				if (matBars[i].dDate >= mdStartDate)
				{
					adDates[nNumBarsToReport] = matBars[i].dDate.ToOADate();
					afOpens[nNumBarsToReport] = matBars[i].tQuote.fOpen;
					afHighs[nNumBarsToReport] = matBars[i].tQuote.fHigh;
					afLows[nNumBarsToReport] = matBars[i].tQuote.fLow;
					afCloses[nNumBarsToReport] = matBars[i].tQuote.fClose;
					afVolumes[nNumBarsToReport] = matBars[i].tQuote.fVolume;

					nNumBarsToReport++;
				}
			}
		}
		finally
		{
			mBarsLock.ReleaseReaderLock();
		}

		// Called outside both locks, so the client callback never runs while bars or requests are
		// held.
		client.OnDataChange(
			nClientId,
			request.Periodicity,
			request.Compression,
			nNumBarsToReport,
			adDates,
			afOpens,
			afHighs,
			afLows,
			afCloses,
			afVolumes,
			afOpenInterests,
			true,   // This is a live data 'packet'
			false); // Don't replace all data
	}
}

namespace NanexxTypesAPI
{
	/// <summary>
	/// struct NEXX_NXXType_SmallDate
	/// Equivalent to the C++ struct NEXX_NXXType_SmallDate
	/// Use to hold dates.
	/// Year is a unsigned short 2 bytes (YY)
	/// Month is a unsigned char 1 byte
	/// Day is a unsigned char 1 byte
	/// the marshal attribute is used when a pointer to the struct is passed
	/// Three fields makes a 4 byte alignment added to the 4 byte alignment
	/// </summary>

	// Equivalent to the C++ struct NEXX_NXXType_SmallDate
	// Use to hold dates.
	// Year is a unsigned short 2 bytes (YY)
	// Month is a unsigned char 1 byte
	// Day is a unsigned char 1 byte
	// the marshal attribute is used when a pointer to the struct is passed
	public struct NEXX_NXXType_SmallDate
	{
		// this struct has two 4 byte alignments, necessary to export the correct struct
		public byte Day;
		public byte Month;
		public ushort Year;
		/// <summary>
		/// Marshalled as a fixed 4-character inline string, which pads the unmanaged layout after
		/// Day, Month and Year.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 4)]
		public string Alignment;

		public NEXX_NXXType_SmallDate(ushort nYear, byte nMonth, byte nDay)
		{
			Year = nYear;
			Month = nMonth;
			Day = nDay;
			// Set to empty so the marshalled padding holds no data.
			Alignment = "";
		}
	}
}
