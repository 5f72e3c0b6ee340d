/*
 * Holds one contact's dynamic rights as three bit fields (presence, primary phone, secondary
 * phone) plus a NotSet flag, and maps them to and from a coarse E_DYNAMIC_RIGHT_LEVEL.
 * SetDynamicRightLevel writes fixed masks for a level. GetDynamicRightLevel reads a level back by
 * exact pattern match. The merge constructor and EnhanceDynamicRights combine two rights sets. The
 * ASN constructor and GetAsnObject convert to and from the wire type, which carries no NotSet
 * flag. DynamicRights adds an owner and a server-user flag and, for server users, asks an
 * IDynamicRightProvider for the effective level while holding its own lock.
 */
using ENetCLRLib;
using System;
using System.Threading;
using NLog;

namespace UCServerConnector.Model
{
    public class UserDynamicRights : ICloneable
    {
		#region Members

		#region Logging

		private static Logger m_Log = LogManager.GetCurrentClassLogger();

		#endregion

		/// <summary>
		/// Passed through to and from the wire object; Equals ignores it, and both Clone methods
		/// deep-copy it.
		/// </summary>
		internal OptionalParameters optionalParams = new OptionalParameters();

		/// <summary>
		/// True means no level has been assigned; GetDynamicRightLevel reports NOT_SET whenever it
		/// is true, whatever the three bit fields hold.
		/// </summary>
		private bool _notSet;
		private long _presenceRights;
		private long _phoneControlRightsPrimary;
		private long _phoneControlRightsSecondary;
		private string _sContactId = string.Empty;
		
		#endregion Members

		public string sContactID
		{
			get { return _sContactId; }
			protected internal set { _sContactId = value; }
		}
		public bool NotSet
		{
			get { return _notSet; }
			protected internal set { _notSet = value; }
		}
		/// <summary>
		/// Each read computes the level and writes a trace entry; each write replaces all three bit
		/// fields and NotSet.
		/// </summary>
		public E_DYNAMIC_RIGHT_LEVEL eDynamicRightLevel
		{
			get { return GetDynamicRightLevel(); }
			protected internal set { SetDynamicRightLevel(value); }
		}
		/// <summary>
		/// The long and enum properties share one backing field and the enum view is a plain cast,
		/// so bits without a named flag survive either way.
		/// </summary>
		public long PresenceRights
		{
			get { return _presenceRights; }
			protected internal set { _presenceRights = value; }
		}
		public PRESENCE_USER_RIGHTS ePresenceRights
		{
			get { return (PRESENCE_USER_RIGHTS)_presenceRights; }
			protected internal set { _presenceRights = (long)value; }
		}
		public long PhoneControlRightsPrimary
		{
			get { return _phoneControlRightsPrimary; }
			protected internal set { _phoneControlRightsPrimary = value; }
		}
		public PHONE_USER_RIGHTS ePhoneControlRightsPrimary
		{
			get { return (PHONE_USER_RIGHTS)_phoneControlRightsPrimary; }
			protected internal set { _phoneControlRightsPrimary = (long)value; }
		}
		public long PhoneControlRightsSecondary
		{
			get { return _phoneControlRightsSecondary; }
			protected internal set { _phoneControlRightsSecondary = value; }
		}
		public PHONE_USER_RIGHTS ePhoneControlRightsSecondary
		{
			get { return (PHONE_USER_RIGHTS)_phoneControlRightsSecondary; }
			protected internal set { _phoneControlRightsSecondary = (long)value; }
		}

		/// <summary>
		/// Null or empty input returns false with level NOT_SET. If parsing fails, TryParse
		/// overwrites level with the enum's zero value, so the NOT_SET assigned above only survives
		/// for null or empty input. Numeric strings such as "3" parse even when no member has that
		/// value.
		/// </summary>
		public static bool TryGetDynamicRightLevel(string rightLevel, out E_DYNAMIC_RIGHT_LEVEL level)
		{
			var result = false;
			level = E_DYNAMIC_RIGHT_LEVEL.NOT_SET;

			if (!string.IsNullOrEmpty(rightLevel))
			{
				if (Enum.TryParse(rightLevel, out level))
				{
					result = true;
				}
			}
			return result;
		}

		/// <summary>
		/// Throws on a null, empty or white-space ID. NOT_SET leaves the masks at NONE and marks
		/// NotSet; any other listed level writes its fixed masks.
		/// </summary>
		public UserDynamicRights(string contactID, E_DYNAMIC_RIGHT_LEVEL rightLevel = E_DYNAMIC_RIGHT_LEVEL.NOT_SET)
		{
			if (string.IsNullOrWhiteSpace(contactID))
			{
				throw new ArgumentNullException("contactID", "ContactID is empty");
			}
			sContactID = contactID;
			NotSet = rightLevel == E_DYNAMIC_RIGHT_LEVEL.NOT_SET;
			SetDynamicRightLevel(rightLevel);
		}

		/// <summary>
		/// Stores the three bit sets unchanged, without mapping them to a level first.
		/// </summary>
		public UserDynamicRights(string contactID, PRESENCE_USER_RIGHTS presenceRights, PHONE_USER_RIGHTS phoneControlRightsPrimary, PHONE_USER_RIGHTS phoneControlRightsSecondary)
		{
			if (string.IsNullOrWhiteSpace(contactID))
			{
				throw new ArgumentNullException("contactID", "ContactID is empty");
			}
			sContactID = contactID;

			ePresenceRights = presenceRights;
			ePhoneControlRightsPrimary = phoneControlRightsPrimary;
			ePhoneControlRightsSecondary = phoneControlRightsSecondary;
			NotSet = eDynamicRightLevel == E_DYNAMIC_RIGHT_LEVEL.NOT_SET;
		}

		/// <summary>
		/// Takes wire data as is, without the blank-ID check the public constructors apply.
		/// </summary>
		internal UserDynamicRights(ENetASNLibV4.AsnUserDynamicRights asnUserDynamicRights)
		{
			sContactID = ENetCLRLib.Common.Asn1ToString(asnUserDynamicRights.u8sObjectID);
			PresenceRights = asnUserDynamicRights.iPresenceRights.mValue;
			PhoneControlRightsPrimary = asnUserDynamicRights.iPhoneControlRightsPrimary.mValue;
			PhoneControlRightsSecondary = asnUserDynamicRights.iPhoneControlRightsSecondary.mValue;
			optionalParams = new OptionalParameters(asnUserDynamicRights.optionalParams);
			// The wire type has no NotSet field, so it is inferred: only the exact, case-sensitive
			// ID GLOBALRIGHTS with all three fields zero counts as not set.
			_notSet = false;
			if ((sContactID.Equals("GLOBALRIGHTS")) && (_presenceRights == 0) && (_phoneControlRightsPrimary == 0) && (_phoneControlRightsSecondary == 0))
			{
				_notSet = true;
			}
		}

		/// <summary>
		/// Merges two rights sets for right1's contact; neither argument may be null. Presence bits
		/// above the low 16 are compared as a level. The side with the higher level keeps all its
		/// bits and gains only the other side's low 16 bits. Example: 0x20005 and 0x10003 give
		/// levels 2 and 1, so the result is 0x20005 | 0x0003 = 0x20007; a tie favours right1. Phone
		/// fields are plain ORs, and the result is NotSet only if both inputs are.
		/// </summary>
		public UserDynamicRights(UserDynamicRights right1, UserDynamicRights right2)
		{
			sContactID = right1.sContactID;

			long Level1 = right1._presenceRights >> 16;
			long Level2 = right2._presenceRights >> 16;

			if (Level1 >= Level2)
			{
				_presenceRights = right1._presenceRights | ((right2._presenceRights) & 0xFFFF);
			}
			else
			{
				_presenceRights = (right2._presenceRights) | ((right1._presenceRights) & 0xFFFF);
			}

			_phoneControlRightsPrimary = right1._phoneControlRightsPrimary | right2._phoneControlRightsPrimary;
			_phoneControlRightsSecondary = right1._phoneControlRightsSecondary | right2._phoneControlRightsSecondary;
			_notSet = right1.NotSet && right2.NotSet;
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// Applies the same merge in place, with this object in right1's role, so a tie keeps this
		/// object's upper presence bits. A null argument changes nothing, but the state is still
		/// logged.
		/// </summary>
		public void EnhanceDynamicRights(UserDynamicRights additionalRights)
		{
			if (additionalRights != null)
			{
				long Level1 = _presenceRights >> 16;
				long Level2 = additionalRights._presenceRights >> 16;

				if (Level1 >= Level2)
				{
					_presenceRights = _presenceRights | ((additionalRights._presenceRights) & 0xFFFF);
				}
				else
				{
					_presenceRights = (additionalRights._presenceRights) | ((_presenceRights) & 0xFFFF);
				}

				_phoneControlRightsPrimary = _phoneControlRightsPrimary | additionalRights._phoneControlRightsPrimary;
				_phoneControlRightsSecondary = _phoneControlRightsSecondary | additionalRights._phoneControlRightsSecondary;
				_notSet = NotSet && additionalRights.NotSet;
			}
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// Overwrites all three fields and NotSet, so any previously merged bits are lost. LOCKED,
		/// NOT_SET and any unlisted value all leave the masks at NONE; only NOT_SET sets NotSet.
		/// </summary>
		public virtual void SetDynamicRightLevel(E_DYNAMIC_RIGHT_LEVEL rights)
		{
			E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS presenceRight = E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS.NONE;
			E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS phoneRight1 = E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS.NONE;
			E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS phoneRight2 = E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS.NONE;

			// Reset first, so every level except NOT_SET clears an earlier NotSet.
			_notSet = false;

			switch (rights)
			{
				case E_DYNAMIC_RIGHT_LEVEL.NOT_SET:
					_notSet = true;
					break;
				case E_DYNAMIC_RIGHT_LEVEL.PUBLIC:
					presenceRight = E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS.PUBLIC;
					phoneRight1 = E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS.NONE;
					phoneRight2 = E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS.NONE;
					break;
				case E_DYNAMIC_RIGHT_LEVEL.COMPANY:
					presenceRight = E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS.COMPANY;
					phoneRight1 = E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS.COMPANY;
					phoneRight2 = E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS.NONE;
					break;
				case E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER:
					presenceRight = E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS.TEAM_MEMBER;
					phoneRight1 = E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS.TEAM_MEMBER;
					phoneRight2 = E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS.TEAM_MEMBER;
					break;
				case E_DYNAMIC_RIGHT_LEVEL.PERSONAL:
					presenceRight = E_DYNAMIC_PRESENCE_USERRIGHTS_LEVEL_MASKS.PERSONAL;
					phoneRight1 = E_DYNAMIC_PHONE_PRIMARY_USERRIGHTS_LEVEL_MASKS.PERSONAL;
					phoneRight2 = E_DYNAMIC_PHONE_SECONDARY_USERRIGHTS_LEVEL_MASKS.PERSONAL;
					break;
				case E_DYNAMIC_RIGHT_LEVEL.LOCKED:
					break;
			}

			_phoneControlRightsPrimary = (long)phoneRight1;
			_phoneControlRightsSecondary = (long)phoneRight2;
			_presenceRights = (long)presenceRight;
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// NotSet is checked first and wins. Otherwise all three fields must equal one fixed triple
		/// per level exactly, so a single extra bit makes every match fail and leads to the
		/// fallback.
		/// </summary>
		internal E_DYNAMIC_RIGHT_LEVEL GetDynamicRightLevel(bool bFromLogger = false)
		{
			// LogDynamicRights calls back here with true; without the flag the two methods would
			// recurse endlessly.
			if (!bFromLogger)
			{
				LogDynamicRights(m_Log);
			}

			if (_notSet)
			{
				return E_DYNAMIC_RIGHT_LEVEL.NOT_SET;
			}
			else if (_presenceRights == 0x088033 && _phoneControlRightsPrimary == 0x000307 && _phoneControlRightsSecondary == 0x000307)
			{
				return E_DYNAMIC_RIGHT_LEVEL.PERSONAL;
			}
			else if (_presenceRights == 0x048023 && _phoneControlRightsPrimary == 0x000207 && _phoneControlRightsSecondary == 0x000007)
			{
				return E_DYNAMIC_RIGHT_LEVEL.TEAM_MEMBER;
			}
			else if (_presenceRights == 0x028021 && _phoneControlRightsPrimary == 0x000007 && _phoneControlRightsSecondary == 0x000000)
			{
				return E_DYNAMIC_RIGHT_LEVEL.COMPANY;
			}
			else if (_presenceRights == 0x018001 && _phoneControlRightsPrimary == 0x000000 && _phoneControlRightsSecondary == 0x000000)
			{
				return E_DYNAMIC_RIGHT_LEVEL.PUBLIC;
			}
			else
			{
                // External contacts don't carry rights that match a level.
                // Expected behaviour is to show the contact.
				if (ePresenceRights.HasFlag(PRESENCE_USER_RIGHTS.UR_PRESENCE_VISIBLE))
				{
					return E_DYNAMIC_RIGHT_LEVEL.PUBLIC;
				}
                // Unmatched rights without the visible presence flag are treated as locked.
                return E_DYNAMIC_RIGHT_LEVEL.LOCKED;
			}
        }

		/// <summary>
		/// NotSet is not written, so a receiver that rebuilds this through the ASN constructor
		/// recovers it only by the GLOBALRIGHTS rule.
		/// </summary>
		internal ENetASNLibV4.AsnUserDynamicRights GetAsnObject()
		{
			ENetASNLibV4.AsnUserDynamicRights newAsnObject = new ENetASNLibV4.AsnUserDynamicRights()
			{
				u8sObjectID = ENetCLRLib.Common.EnsureAsn1String(sContactID),
				iPresenceRights = new Com.Garlabex.Asn1.Runtime.Asn1Integer(_presenceRights),
				iPhoneControlRightsPrimary = new Com.Garlabex.Asn1.Runtime.Asn1Integer(_phoneControlRightsPrimary),
				iPhoneControlRightsSecondary = new Com.Garlabex.Asn1.Runtime.Asn1Integer(_phoneControlRightsSecondary),
				optionalParams = optionalParams.GetAsnObject()
			};
			return newAsnObject;
		}

		/// <summary>
		/// Null and objects of other types give false; everything else defers to the typed
		/// overload.
		/// </summary>
		public bool Equals(object obj)
		{
			UserDynamicRights rights2 = obj as UserDynamicRights;
			if (rights2 == null)
			{
				return false;
			}
			return this.Equals(rights2);
		}

		/// <summary>
		/// Compares NotSet and the raw bit fields exactly and the contact ID ignoring case;
		/// optionalParams take no part. Two objects that report the same level can still be
		/// unequal, for example when one carries extra presence bits but still falls back to
		/// PUBLIC.
		/// </summary>
		public bool Equals(UserDynamicRights rights2)
		{
			// If parameter is null, return false.
			if (Object.ReferenceEquals(rights2, null))
			{
				return false;
			}
			if (!this.NotSet.Equals(rights2.NotSet))
			{
				return false;
			}
			if (!this.PresenceRights.Equals(rights2.PresenceRights))
			{
				return false;
			}
			if (!this.PhoneControlRightsPrimary.Equals(rights2.PhoneControlRightsPrimary))
			{
				return false;
			}
			if (!this.PhoneControlRightsSecondary.Equals(rights2.PhoneControlRightsSecondary))
			{
				return false;
			}
			if (!this.sContactID.Equals(rights2.sContactID, StringComparison.InvariantCultureIgnoreCase))
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Builds one summary line, traces it only when a logger is passed, and returns it either
		/// way. It asks for the level with bFromLogger set so that it does not re-enter itself.
		/// </summary>
		internal string LogDynamicRights(Logger logger = null)
		{
			string sPresanceRights = string.Format("[Presence={0} ({1})]", PresenceRights, ePresenceRights.ToString());
			string sPhone1Rights = string.Format("[Phone1={0} ({1})]", PhoneControlRightsPrimary, ePhoneControlRightsPrimary.ToString());
			string sPhone2Rights = string.Format("[Phone2={0} ({1})]", PhoneControlRightsSecondary, ePhoneControlRightsSecondary.ToString());
			string sRightLevel = string.Format("[RightLevel={0}]", GetDynamicRightLevel(true).ToString());

			string message = string.Format("DynamicRights for [{0}] (NotSet={1}): {2} {3} {4} {5}",
				sContactID,
				NotSet,
				sRightLevel,
				sPresanceRights,
				sPhone1Rights,
				sPhone2Rights);
			if (logger != null)
			{
				logger.Trace(message);
			}
			return message;
		}

        /// <summary>
        /// The constructor call throws for a blank contact ID. The initializer then overwrites
        /// every field that constructor set, including NotSet, with this object's values.
        /// </summary>
        public object Clone()
        {
			return new UserDynamicRights(string.Copy(sContactID), E_DYNAMIC_RIGHT_LEVEL.NOT_SET)
			{
				_phoneControlRightsPrimary = _phoneControlRightsPrimary,
				_phoneControlRightsSecondary = _phoneControlRightsSecondary,
				_presenceRights = _presenceRights,
				_notSet = _notSet,
				optionalParams = (OptionalParameters)optionalParams.Clone()
			};
		}
	}


	public class DynamicRights : UserDynamicRights, ICloneable
    {
        #region Members 

		    #region Logging

			private static Logger m_Log = LogManager.GetCurrentClassLogger();

			#endregion

            /// <summary>
            /// Guards the Owner and IsServerUser setters and both level queries; the property
            /// getters read without it.
            /// </summary>
            private object _syncroot = new object();
    		
		    private string _owner = "";
            public string Owner
            {
                get { return _owner; }
                private set 
                {
                    var lockTaken = false;
					try
					{
						Monitor.Enter(_syncroot, ref lockTaken);
						_owner = value;
					}
					finally
					{
						if (lockTaken) Monitor.Exit(_syncroot);
					}
		        }
	        }

		    private bool _isServerUser;
            public bool IsServerUser
            {
                get { return _isServerUser; }
                private set 
                {
                    var lockTaken = false;
					try
					{
						Monitor.Enter(_syncroot, ref lockTaken);
						_isServerUser = value;
					}
					finally
					{
						if (lockTaken) Monitor.Exit(_syncroot);
					}
		        }
	        }

        #endregion

        /// <summary>
        /// Copies the contact and the three bit fields through the enum properties. Owner stays
        /// empty, IsServerUser stays false and optionalParams starts fresh. NotSet is recomputed by
        /// the base constructor rather than copied.
        /// </summary>
        internal DynamicRights(UserDynamicRights rights) : base(rights.sContactID, rights.ePresenceRights, rights.ePhoneControlRightsPrimary, rights.ePhoneControlRightsSecondary)
        {
	        LogDynamicRights(m_Log);
        }

		internal DynamicRights(string ownerID, bool bIsServerUser, UserDynamicRights rights) : base(rights.sContactID, rights.ePresenceRights, rights.ePhoneControlRightsPrimary, rights.ePhoneControlRightsSecondary)
		{
			Owner = ownerID;
			IsServerUser = bIsServerUser;
			LogDynamicRights(m_Log);
		}

		public DynamicRights(string ownerID, string contactID, bool bIsServerUser, E_DYNAMIC_RIGHT_LEVEL rightLevel = E_DYNAMIC_RIGHT_LEVEL.NOT_SET) : base(contactID, rightLevel)
		{
			Owner = ownerID;
			IsServerUser = bIsServerUser;
			// The base constructor has already logged in its own format; this entry adds owner and
			// server flag.
			LogDynamicRights(m_Log);
        }

		public DynamicRights(string ownerID, string contactID, bool bIsServerUser, PRESENCE_USER_RIGHTS presenceRights, PHONE_USER_RIGHTS phoneControlRightsPrimary, PHONE_USER_RIGHTS phoneControlRightsSecondary) : base(contactID, presenceRights, phoneControlRightsPrimary, phoneControlRightsSecondary)
		{
			Owner = ownerID;
			IsServerUser = bIsServerUser;
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// Owner stays empty and IsServerUser false, so GetRightLevel uses only this object's own
		/// fields.
		/// </summary>
		public DynamicRights(string contactID) : base(contactID, E_DYNAMIC_RIGHT_LEVEL.NOT_SET)
		{
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// Merges the rights as the base constructor does, but takes owner and server flag from
		/// right1 only; right2's values are dropped.
		/// </summary>
		public DynamicRights(DynamicRights right1, DynamicRights right2) : base(right1, right2)
		{
			sContactID = right1.sContactID;
			_isServerUser = right1.IsServerUser;
			_owner = right1.Owner;
			LogDynamicRights(m_Log);
		}

		/// <summary>
		/// Hides the base method rather than overriding it. Calls made inside UserDynamicRights,
		/// such as from SetDynamicRightLevel, still log the base format without the owner.
		/// </summary>
		internal string LogDynamicRights(Logger logger = null)
		{
			string sPresanceRights = string.Format("[Presence={0} ({1})]", PresenceRights, ePresenceRights.ToString());
			string sPhone1Rights = string.Format("[Phone1={0} ({1})]", PhoneControlRightsPrimary, ePhoneControlRightsPrimary.ToString());
			string sPhone2Rights = string.Format("[Phone2={0} ({1})]", PhoneControlRightsSecondary, ePhoneControlRightsSecondary.ToString());
			string sRightLevel = string.Format("[RightLevel={0}]", GetDynamicRightLevel(true).ToString());

			string message = string.Format("DynamicRights for [{0}->{1}] (IsServerUser={2}) (NotSet={3}): {4} {5} {6} {7}",
				Owner,
				sContactID,
				IsServerUser,
				NotSet,
				sRightLevel,
				sPresanceRights,
				sPhone1Rights,
				sPhone2Rights);
			if (logger != null)
			{
				logger.Trace(message);
			}
			return message;
		}

		/// <summary>
		/// Server users get the level of the rights the provider computes for Owner and this
		/// contact. Other users get their own level and the provider is never touched, so it may be
		/// null for them. The lock stays held during the provider call.
		/// </summary>
		public E_DYNAMIC_RIGHT_LEVEL GetRightLevel(IDynamicRightProvider rightsProvider)
		{
			var lockTaken = false;
			try
			{
				Monitor.Enter(_syncroot, ref lockTaken);
                
				E_DYNAMIC_RIGHT_LEVEL retVal;
				UserDynamicRights tempRights;
				if (IsServerUser)
				{
					tempRights = rightsProvider.GetEffectivRightLevel(Owner, this);
					retVal = tempRights.GetDynamicRightLevel();
				}
				else
				{
					retVal = this.GetDynamicRightLevel();
				}
				if (m_Log.IsDebugEnabled)
				{
					m_Log.Debug("GetRightLevel returns [Level={0}] [Owner={1}] [Contact={2}] [IsServerUser={3}]", retVal.ToString(), Owner, sContactID, IsServerUser);
				}
				return retVal;
			}
			finally
			{
				if (lockTaken) Monitor.Exit(_syncroot);
			}
		}

		/// <summary>
		/// Non-server users get LOCKED without the provider being consulted; server users get
		/// whatever the provider returns for Owner.
		/// </summary>
		public E_DYNAMIC_RIGHT_LEVEL GetPossibleMinimalRightLevel(IDynamicRightProvider rightsProvider)
		{
			var lockTaken = false;
			try
			{
				Monitor.Enter(_syncroot, ref lockTaken);

				E_DYNAMIC_RIGHT_LEVEL retVal = E_DYNAMIC_RIGHT_LEVEL.LOCKED;
				if (IsServerUser)
				{
					retVal = rightsProvider.PossibleMinRightLevel(Owner);
				}
				if (m_Log.IsDebugEnabled)
				{
					m_Log.Debug("GetPossibleMinimalRightLevel returns [Level={0}] [Owner={1}] [Contact={2}] [IsServerUser={3}]", retVal.ToString(), Owner, sContactID, IsServerUser);
				}
				return retVal;
			}
			finally
			{
				if (lockTaken) Monitor.Exit(_syncroot);
			}
		}

		/// <summary>
		/// Copies every field, including owner fields, NotSet and the optional parameters, and
		/// gives the copy its own lock.
		/// </summary>
		public new object Clone()
        {
			var copy = (DynamicRights)MemberwiseClone();
			// MemberwiseClone copies the lock reference; without a new object, the copy and the
			// original would serialize on one monitor.
			copy._syncroot = new object();
			// MemberwiseClone shares optionalParams, so it is cloned to keep changes to one copy
			// out of the other.
			copy.optionalParams = (OptionalParameters)optionalParams.Clone();
			return copy;
		}
    }
}
