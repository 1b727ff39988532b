using System;
using System.Collections;
using System.Collections.Generic;
using DalmeBex.DCA.Common.ScanData;

namespace App.Validation
{
    /// <summary>
    /// The meters read from one device by key. Scan runs the steps a reader overrides: the
    /// registered queries and loads, then the derived and calculated meters.
    /// </summary>
    public abstract class MeterScanBase : OidProviderBase, IEnumerable<KeyValuePair<MeterKey, MeterExpression>>
    {
        private readonly Dictionary<MeterKey, MeterExpression> meters = new Dictionary<MeterKey, MeterExpression>();
        protected readonly Dictionary<MeterKey, MeterExpression> derivedMeters = new Dictionary<MeterKey, MeterExpression>();
        public readonly Dictionary<string, MeterExpression> CustomMeters = new Dictionary<string, MeterExpression>();
        protected readonly List<Action> Queries = new List<Action>();
        public readonly List<string> SupportedFeatures = new List<string>();
        public bool IsMonochrome;

        protected MeterScanBase(string ipAddress, bool useExtendedMeters, OidDelegates.FindHandler findHandler,
            OidDelegates.ExpandHandler expandHandler, string community = "public")
            : base(ipAddress, useExtendedMeters, findHandler, expandHandler, community)
        {
        }

        public string IpAddress { get { return Address; } }
        public bool UseExtendedMeters { get { return Option; } }
        protected OidDelegates.FindHandler Session { get { return FindNode; } }
        protected OidDelegates.FindHandler Operation { get { return FindNode; } }
        protected OidDelegates.ExpandHandler SnmpClient { get { return ExpandNodes; } }

        /// <summary>
        /// The derived and calculated meters, apart from the meters read.
        /// </summary>
        public Dictionary<MeterKey, MeterExpression> CalculatedMeters { get { return derivedMeters; } }

        /// <summary>
        /// A meter not read gives a NotAvailable expression.
        /// </summary>
        public MeterExpression this[MeterKey key]
        {
            get
            {
                MeterExpression value;
                return meters.TryGetValue(key, out value) ? value : new MeterExpression { Status = OidConstants.Enum.NotAvailable };
            }
            set { meters[key] = value; }
        }

        public virtual void Reset() { }
        public virtual void Populate() { }
        public virtual void LoadMeterValues() { }
        public virtual void ReadOidValues() { }
        public virtual void InitializeDefaults() { }
        public virtual void ComputeCalculatedMeters() { }

        public void Scan()
        {
            meters.Clear();
            CustomMeters.Clear();
            Reset();
            Populate();
            foreach (Action query in Queries) query();
            LoadMeterValues();
            ReadOidValues();
            InitializeDefaults();
            ComputeCalculatedMeters();
        }

        /// <summary>
        /// Registers a LoadMeter of the OIDs for the next Scan.
        /// </summary>
        protected void AddMeter(MeterKey key, OidDelegates.FindHandler operation, params string[] oids)
        {
            Queries.Add(() => LoadMeter(key, operation, oids));
        }

        /// <summary>
        /// The first OID read valid sets the meter; with none the meter keeps its value.
        /// </summary>
        protected void LoadMeter(MeterKey key, OidDelegates.FindHandler session, string[] oids)
        {
            foreach (string oid in oids)
            {
                MeterExpression value = new MeterExpression(session(oid, Community));
                if (value.IsValid())
                {
                    this[key] = value;
                    return;
                }
            }
        }

        /// <summary>
        /// The meter is the sum of the OIDs read valid; with none it keeps its value.
        /// </summary>
        protected void LoadMeterSum(MeterKey key, OidDelegates.FindHandler session, string[] oids)
        {
            MeterExpression sum = MeterExpression.Sum(Array.ConvertAll(oids, oid => new MeterExpression(session(oid, Community))));
            if (sum.IsValid())
                this[key] = sum;
        }

        /// <summary>
        /// A valid meter read from the device stands; else the first valid candidate becomes the
        /// calculated meter. Returns the meter's value either way (NotAvailable with none).
        /// </summary>
        protected MeterExpression CalculateMeter(MeterKey key, MeterExpression[] candidates)
        {
            MeterExpression current = this[key];
            if (current.IsValid()) return current;

            foreach (MeterExpression candidate in candidates)
            {
                if (candidate.IsValid())
                {
                    derivedMeters[key] = candidate;
                    return candidate;
                }
            }
            return current;
        }

        protected void AddDerivedMeter(MeterKey key, MeterExpression[] candidates)
        {
            CalculateMeter(key, candidates);
        }

        public IEnumerator<KeyValuePair<MeterKey, MeterExpression>> GetEnumerator()
        {
            return meters.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
