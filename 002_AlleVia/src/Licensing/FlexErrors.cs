/*
 * Translates a numeric license error number into a short symbolic name or a readable message by
 * looking it up in one static table of name–message pairs. Both lookups take the absolute value of
 * the number as the row index, so a negative error code and its positive counterpart give the same
 * row. Numbers past the end of the table fall back to a shared "unknown" string instead of
 * throwing. The table is read-only in practice and no call order is needed, because nothing
 * besides the static table is kept between calls.
 */
using System;

namespace AlleVia.Licensing
{
    /// <summary>
    /// Holds only static members, so callers use the two lookup methods directly and never need an
    /// instance.
    /// </summary>
    public class FlexErrors
    {
        /// <summary>
        /// Each inner array has exactly two entries: index 0 is the symbolic name and index 1 is
        /// the message text. A row's position in the outer array is its error number. For example,
        /// row 0 is "OK" and "Success.", and row 4 is "MAXUSERS". Inserting, removing or reordering
        /// rows therefore shifts the meaning of every later number, so new entries belong only at
        /// the end.
        /// </summary>
        private static string[][] errors = new string[][]
{
new string[] {
	"OK",
	"Success."
},
new string[] {
	"NOCONFFILE",
	"Cannot find license file."
},
new string[] {
	"BADFILE",
	"Invalid license file syntax."
},
new string[] {
	"NOSERVER",
	"No license server system for this feature."
},
new string[] {
	"MAXUSERS",
	"Licensed number of users already reached."
},
new string[] {
	"NOFEATURE",
	"No such feature exists."
},
new string[] {
	"NOSERVICE",
	"No port number in license file and \"FlexNet\" service does not exist."
},
new string[] {
	"NOSOCKET",
	"No socket connection to license server manager."
},
new string[] {
	"BADCODE",
	"Invalid (inconsistent) license key."
},
new string[] {
	"NOTTHISHOST",
	"Invalid host."
},
new string[] {
	"LONGGONE",
	"Feature has expired."
},
new string[] {
	"BADDATE",
	"Invalid date format in license file."
},
new string[] {
	"BADCOMM",
	"Invalid returned data from license server system."
},
new string[] {
	"NO_SERVER_IN_FILE",
	"No SERVER lines in license file."
},
new string[] {
	"BADHOST",
	"Cannot find SERVER hostname in network database."
},
new string[] {
	"CANTCONNECT",
	"Cannot connect to license server system."
},
new string[] {
	"CANTREAD",
	"Cannot read data from license server system."
},
new string[] {
	"CANTWRITE",
	"Cannot write data to license server system."
},
new string[] {
	"NOSERVSUPP",
	"License server system does not support this feature."
},
new string[] {
	"SELECTERR",
	"Error in select system call."
},
new string[] {
	"SERVBUSY",
	"License server system busy (no majority)."
},
new string[] {
	"OLDVER",
	"License file does not support this version."
},
new string[] {
	"CHECKINBAD",
	"Feature checkin failure detected with license server system."
},
new string[] {
	"BUSYNEWSERV",
	"License server system temporarily busy (new server connecting)."
},
new string[] {
	"USERSQUEUED",
	"Users are queued for this feature."
},
new string[] {
	"SERVLONGGONE",
	"License server system does not support this version of this feature."
},
new string[] {
	"TOOMANY",
	"Request for more licenses than this feature supports."
},
new string[] {
	"CANTREADKMEM",
	"Cannot read /dev/kmem."
},
new string[] {
	"CANTREADVMUNIX",
	"Cannot read /vmunix."
},
new string[] {
	"CANTFINDETHER",
	"Cannot find ethernet device."
},
new string[] {
	"NOREADLIC",
	"Cannot read license file."
},
new string[] {
	"TOOEARLY",
	"Feature start date is in the future."
},
new string[] {
	"NOSUCHATTR",
	"No such attribute."
},
new string[] {
	"BADHANDSHAKE",
	"Bad encryption handshake with vendor daemon."
},
new string[] {
	"CLOCKBAD",
	"Clock difference too large between client and license server system."
},
new string[] {
	"FEATQUEUE",
	"In the queue for this feature."
},
new string[] {
	"FEATCORRUPT",
	"Feature database corrupted in vendor daemon."
},
new string[] {
	"BADFEATPARAM",
	"Duplicate selection mismatch for this feature."
},
new string[] {
	"FEATEXCLUDE",
	"User/host on EXCLUDE list for feature."
},
new string[] {
	"FEATNOTINCLUDE",
	"User/host not on INCLUDE list for feature."
},
new string[] {
	"CANTMALLOC",
	"Cannot allocate dynamic memory."
},
new string[] {
	"NEVERCHECKOUT",
	"Feature was never checked out."
},
new string[] {
	"BADPARAM",
	"Invalid parameter."
},
new string[] {
	"NOKEYDATA",
	"No key data supplied in call to lc_new_job() or lc_init()."
},
new string[] {
	"BADKEYDATA",
	"Invalid key data supplied."
},
new string[] {
	"FUNCNOTAVAIL",
	"Function not available in this version."
},
new string[] {
	"DEMOKIT",
	"Software is evaluation version."
},
new string[] {
	"NOCLOCKCHECK",
	"Clock setting check not available in vendor daemon."
},
new string[] {
	"BADPLATFORM",
	"Platform not enabled."
},
new string[] {
	"DATE_TOOBIG",
	"Date invalid for binary format."
},
new string[] {
	"EXPIREDKEYS",
	"Key data has expired."
},
new string[] {
	"NOFLEXLMINIT",
	"Not initialized."
},
new string[] {
	"NOSERVRESP",
	"Vendor daemon did not respond within timeout interval."
},
new string[] {
	"CHECKOUTFILTERED",
	"Checkout request rejected by vendor-defined checkout filter."
},
new string[] {
	"NOFEATSET",
	"No FEATURESET line in license file."
},
new string[] {
	"BADFEATSET",
	"Incorrect FEATURESET line in license file."
},
new string[] {
	"CANTCOMPUTEFEATSET",
	"Cannot compute FEATURESET data from license file."
},
new string[] {
	"SOCKETFAIL",
	"socket() call failed."
},
new string[] {
	"SETSOCKFAIL",
	"setsockopt() call failed."
},
new string[] {
	"BADCHECKSUM",
	"Message checksum failure."
},
new string[] {
	"SERVBADCHECKSUM",
	"License server system message checksum failure."
},
new string[] {
	"SERVNOREADLIC",
	"Cannot read license file data from license server system."
},
new string[] {
	"NONETWORK",
	"Network software (tcp/ip) not available."
},
new string[] {
	"NOTLICADMIN",
	"You are not a license administrator."
},
new string[] {
	"REMOVETOOSOON",
	"lmremove request before the minimum lmremove interval."
},
new string[] {
	"BADVENDORDATA",
	"Unknown VENDORCODE struct type passed to lc_new_job() or lc_init()."
},
new string[] {
	"LIBRARYMISMATCH",
	"Include file/library version mismatch."
},
new string[] {
	"NONETOBORROW",
	"No licenses available to borrow."
},
new string[] {
	"NOBORROWSUPP",
	"License BORROW support not enabled."
},
new string[] {
	"LM_NOTONSERVER",
	"FLOAT_OK can't run standalone on license server system."
},
new string[] {
	"LM_BORROWLOCKED",
	"Meter already being updated, locked."
},
new string[] {
	"BAD_TZ",
	"Invalid TZ environment variable."
},
new string[] {
	"OLDVENDORDATA",
	"Old VENDORCODE (3-word) struct type passed to lc_new_job() or lc_init()."
},
new string[] {
	"LOCALFILTER",
	"Local checkout filter rejected request."
},
new string[] {
	"LM_ENDPATH",
	"Attempt to read beyond end of license file path."
},
new string[] {
	"LM_VMS_SETIMR_FAILED",
	"SYS$SETIMR call failed."
},
new string[] {
	"LM_INTERNAL_ERROR",
	"Internal Error - Please report to Flexera Software LLC."
},
new string[] {
	"LM_BAD_VERSION",
	"Bad version number - must be floating point number, with no letters."
},
new string[] {
	"LM_NOADMINAPI",
	"FLEXadmin API functions not available."
},
new string[] {
	"LM_NOFILEOPS",
	"Internal error -79."
},
new string[] {
	"LM_NODATAFILE",
	"Internal error -80."
},
new string[] {
	"LM_NOFILEVSEND",
	"Internal error -81."
},
new string[] {
	"LM_BADPKG",
	"Invalid PACKAGE line in license file."
},
new string[] {
	"LM_SERVOLDVER",
	"Version of vendor daemon is too old."
},
new string[] {
	"LM_USERBASED",
	"USER_BASED license has no specified users -- see license server system log."
},
new string[] {
	"LM_NOSERVCAP",
	"License server system does not support this request."
},
new string[] {
	"LM_OBJECTUSED",
	"License object already in use."
},
new string[] {
	"LM_MAXLIMIT",
	"Checkout exceeds MAX specified in options file."
},
new string[] {
	"LM_BADSYSDATE",
	"System clock has been set back."
},
new string[] {
	"LM_PLATNOTLIC",
	"This platform not authorized by license."
},
new string[] {
	"LM_FUTURE_FILE",
	"Future license file format or misspelling in license file."
},
new string[] {
	"LM_DEFAULT_SEEDS",
	"Encryption seeds are non-unique."
},
new string[] {
	"LM_SERVER_REMOVED",
	"Feature removed during lmreread, or wrong SERVER line hostid."
},
new string[] {
	"LM_POOL",
	"This feature is available in a different license pool."
},
new string[] {
	"LM_LGEN_VER",
	"Attempt to generate license with incompatible attributes."
},
new string[] {
	"LM_NOT_THIS_HOST",
	"Network connect to THIS_HOST failed."
},
new string[] {
	"LM_HOSTDOWN",
	"License server machine is down or not responding."
},
new string[] {
	"LM_VENDOR_DOWN",
	"The desired vendor daemon is down."
},
new string[] {
	"LM_CANT_DECIMAL",
	"This FEATURE line can't be converted to decimal format."
},
new string[] {
	"LM_BADDECFILE",
	"The decimal format license is typed incorrectly."
},
new string[] {
	"LM_REMOVE_LINGER",
	"Cannot remove a linger license."
},
new string[] {
	"LM_RESVFOROTHERS",
	"All licenses are reserved for others."
},
new string[] {
	"LM_BORROW_ERROR",
	"A FLEXid borrow error occurred."
},
new string[] {
	"LM_TSOK_ERR",
	"Cannot checkout an uncounted license within a Windows Terminal Services guest session."
},
new string[] {
	"LM_BORROW_TOOLONG",
	"Cannot borrow that long."
},
new string[] {
	"LM_UNBORROWED_ALREADY",
	"Feature already returned to license server system."
},
new string[] {
	"LM_SERVER_MAXED_OUT",
	"License server system is out of network connections."
},
new string[] {
	"LM_NOBORROWCOMP",
	"Cannot borrow a PACKAGE component."
},
new string[] {
	"LM_BORROW_METEREMPTY",
	"unknown"
},
new string[] {
	"LM_NOBORROWMETER",
	"unknown"
},
new string[] {
	"LM_NODONGLE",
	"Cannot read dongle: check dongle or driver."
},
new string[] {
	"LM_NORESLINK",
	"lmgr.res, Windows Resource file, not linked."
},
new string[] {
	"LM_NODONGLEDRIVER",
	"Missing Dongle Driver."
},
new string[] {
	"LM_FLEXLOCK2CKOUT",
	""
},
new string[] {
	"LM_SIGN_REQ",
	"SIGN= keyword required but missing from the license certificate."
},
new string[] {
	"LM_PUBKEY_ERR",
	"Error in Public Key package."
},
new string[] {
	"LM_NOTRLSUPPORT",
	"TRL not supported for this platform."
},
new string[] {
	"LM_BORROW_LINGER_ERR",
	"BORROW failed."
},
new string[] {
	"LM_BORROW_EXPIRED",
	"BORROW period expired."
},
new string[] {
	"LM_MUST_BE_LOCAL",
	"lmdown/lmreread must be run on the license server machine."
},
new string[] {
	"LM_BORROW_DOWN",
	"Cannot lmdown the server when licenses are borrowed."
},
new string[] {
	"LM_FLOATOK_ONEHOSTID",
	"FLOAT_OK requires exactly one dongle hostid."
},
new string[] {
	"LM_BORROW_DELETE_ERR",
	"Unable to delete local borrow info."
},
new string[] {
	"LM_BORROW_RETURN_EARLY_ERR",
	"Returning a borrowed license early is not supported."
},
new string[] {
	"LM_BORROW_RETURN_SERVER_ERR",
	"Error returning borrowed license."
},
new string[] {
	"LM_CANT_CHECKOUT_JUST_PACKAGE",
	"A PACKAGE component must be specified."
},
new string[] {
	"LM_COMPOSITEID_INIT_ERR",
	"Composite hostid not initialized."
},
new string[] {
	"LM_COMPOSITEID_ITEM_ERR",
	"An item needed for composite hostid missing or invalid."
},
new string[] {
	"LM_BORROW_MATCH_ERR",
	"Error, borrowed license doesn't match any known server license."
},
new string[] {
	"LM_NULLPOINTER	  ",
	"Internal Error (NULL pointer)."
},
new string[] {
	"LM_BADHANDLE		  ",
	"Internal Error (Bad handle)."
},
new string[] {
	"LM_EMPTYSTRING	  ",
	"Internal Error (Empty string)."
},
new string[] {
	"LM_BADMEMORYACCESS ",
	"Internal Error (Bad memory access)."
},
new string[] {
	"LM_NOTSUPPORTED	  ",
	"Internal Error (Operation not supported)."
},
new string[] {
	"LM_NULL_JOB_HANDLE",
	"Job handle is NULL.   ."
},
new string[] {
	"LM_EVENTLOG_INIT_ERR",
	"Error enabling event log."
},
new string[] {
	"LM_EVENTLOG_DISABLED",
	"Event logging is disabled."
},
new string[] {
	"LM_EVENTLOG_WRITE_ERR",
	"Error writing to event log."
},
new string[] {
	"LM_BADINDEX",
	"Internal error (Bad index)."
},
new string[] {
	"LM_TIMEOUT",
	"Timeout."
},
new string[] {
	"LM_BADCOMMAND",
	"Bad message command."
},
new string[] {
	"LM_SOCKET_BROKEN_PIPE",
	"Error writing to socket.  Peer has closed socket."
},
new string[] {
	"LM_INVALID_SIGNATURE",
	"Error, cannot generate version specific license tied to a single hostid, which is composite."
},
new string[] {
	"LM_UNCOUNTED_NOT_SUPPORTED",
	"Version-specific signatures are not supported for uncounted licenses."
},
new string[] {
	"LM_REDUNDANT_SIGNATURES",
	"License template contains redundant signature specifiers."
},
new string[] {
	"LM_BADCODE_V71_LK",
	"Invalid V71_LK signature."
},
new string[] {
	"LM_BADCODE_V71_SIGN",
	"Invalid V71_SIGN signature."
},
new string[] {
	"LM_BADCODE_V80_LK",
	"Invalid V80_LK signature."
},
new string[] {
	"LM_BADCODE_V80_SIGN",
	"Invalid V80_SIGN signature."
},
new string[] {
	"LM_BADCODE_V81_LK",
	"Invalid V81_LK signature."
},
new string[] {
	"LM_BADCODE_V81_SIGN",
	"Invalid V81_SIGN signature."
},
new string[] {
	"LM_BADCODE_V81_SIGN2",
	"Invalid V81_SIGN2 signature."
},
new string[] {
	"LM_BADCODE_V84_LK",
	"Invalid V84_LK signature."
},
new string[] {
	"LM_BADCODE_V84_SIGN",
	"Invalid V84_SIGN signature."
},
new string[] {
	"LM_BADCODE_V84_SIGN2",
	"Invalid V84_SIGN2 signature."
},
new string[] {
	"LM_LK_REQ",
	"License key required but missing from the license certificate."
},
new string[] {
	"LM_BADAUTH	*/",
	"Invalid AUTH=\"SIGN\" signature."
},
new string[] {
	"LM_REPAIR_NEEDED",
	"Trusted Storage compromised; repair needed"
},
new string[] {
	"LM_TS_OPEN",
	"Trusted Storage open failure"
},
new string[] {
	"LM_BAD_FULFILLMENT",
	"Invalid fulfillment record"
},
new string[] {
	"LM_BAD_ACTREQ",
	"Invalid activation request received"
},
new string[] {
	"LM_TS_NO_FULFILL_MATCH",
	"No fulfillment exists in trusted storage which matches the request"
},
new string[] {
	"LM_BAD_ACT_RESP",
	"Invalid activation response received"
},
new string[] {
	"LM_CANTRETURN",
	"Cannot return the specified activation"
},
new string[] {
	"LM_RETURNEXCEEDSMAX",
	"Return count(s) would exceed max for the fulfillment"
},
new string[] {
	"LM_NO_REPAIRS_LEFT",
	"No repair count left"
},
new string[] {
	"LM_NOT_ALLOWED",
	"Specified operation is not allowed."
},
new string[] {
	"LM_ENTLEXCLUDE",
	"User/host on EXCLUDE list for entitlement."
},
new string[] {
	"LM_ENTLNOTINCLUDE",
	"User/host not in INCLUDE list for entitlement."
},
new string[] {
	"LM_ACTIVATION",
	"Activation error"
},
new string[] {
	"LM_TS_BADDATE",
	"Invalid date format in trusted storage."
},
new string[] {
	"LM_ENCRYPTION_FAILED",
	"Message Encryption failed"
},
new string[] {
	"LM_DECRYPTION_FAILED",
	"Message Decryption failed"
},
new string[] {
	"LM_BADCONTEXT",
	"Bad Filter Context"
},
new string[] {
	"LM_SUPERSEDE_CONFLICT",
	" SUPERSEDE feature conflict"
},
new string[] {
	"LM_INVALID_SUPERSEDE_SIGN",
	" Invalid SUPERSEDE_SIGN syntax"
},
new string[] {
	"LM_SUPERSEDE_SIGN_EMPTYSTRING",
	"SUPERSEDE_SIGN does not contain a feature name and license signature"
},
new string[] {
	"LM_ONE_TSOK_PLATFORM_ERR",
	"ONE_TS_OK is not supported in this Windows Platform."
},
new string[] {
	"LM_ONE_TSOK_MTX_ERR",
	"Internal Error - 178. Please report to Flexera Software LLC."
},
new string[] {
	"LM_ONE_TSOK_ERR",
	"Only One Terminal Server Remote Client checkout is allowed for this feature."
},
new string[] {
	"LM_SSIDNULL",
	"Internal Error - 180. Please report to Flexera Software LLC."
},
new string[] {
	"LM_SMTXNOTREL",
	"Internal Error - 181. Please report to Flexera Software LLC."
},
new string[] {
	"LM_MTXNOPERM ",
	"Internal Error - 182. Please report to Flexera Software LLC."
},
new string[] {
	"LM_COMPOSITEID_ETHER_ERR",
	"More than one ethernet hostid not supported in composite hostid definition."
},
new string[] {
	"LM_LIC_FILE_CHAR_EXCEED",
	"The number of characters in the license file paths exceeds the permissible limit."
},
new string[] {
	"LM_TZ_INVALID_SYNTAX",
	"Invalid TZ keyword syntax."
},
new string[] {
	"LM_TZ_INVALID_TZONE_SPEC",
	"Invalid time zone override specification in the client."
},
new string[] {
	"LM_TZ_INVALID_TZONE_INFO",
	"The time zone information could not be obtained."
},
new string[] {
	"LM_TZ_UNAUTHORIZED",
	"License client time zone not authorized for license rights."
},
new string[] {
	"LM_INVALID_VM_PLATFORMS",
	"Invalid syntax for VM_PLATFORMS keyword."
},
new string[] {
	"LM_VM_PHYSICAL_ONLY",
	"Feature can be checked out from Physical machine only."
},
new string[] {
	"LM_VM_VIRTUAL_ONLY",
	"FEATURE can be checked out from Virtual machine only."
},
new string[] {
	"LM_VM_NOT_SUPPORT",
	"VM platform not authorized by license."
},
new string[] {
	"LM_VM_BAD_KEY",
	"FNP vendor keys do not support Virtualization feature."
},
new string[] {
	"LM_MAXLIMIT_EXCEED",
	"Checkout request denied as it exceeds the MAX limit specified in the options file."
},
new string[] {
	"LM_BA_API_INTERNAL_ERROR",
	"Binding agent API - Internal error."
},
new string[] {
	"LM_BA_COMM_ERROR",
	"Binding agent communication error."
},
new string[] {
	"LM_INVALID_BA_VERSION",
	"Invalid Binding agent version."
},
new string[] {
	"LM_UNSUPPORTED_FEATURE_HOSTID",
	"Unsupported hostid provided in feature line."
},
new string[] {
	"LM_SERVERQUERY_LOAD_REQUEST_FAILED",
	"Failed to load ServerQuery request."
},
new string[] {
	"LM_SERVERQUERY_RESPONSE_FAILED",
	"Failed to generate ServerQuery response."
},
new string[] {
	"LM_INVALID_IPADDRESS",
	"Invalid IPaddress used while overriding."
},
new string[] {
	"LM_UNRESOLVED_FEATURE",
	"Returning borrowed feature failed as same feature borrowed from different Vendor daemons."
},
new string[] {
	"LM_TS_GET_TOTAL_FEAT_COUNT_FAILED",
	"Failed to get the total feature count. "
},
new string[] {
	"LM_TS_ACT_RECLAIM_NOT_ALLOWED",
	"Activation borrow reclaim operation is not allowed. "
},
new string[] {
	"LM_TS_ACT_RECLAIM_FAILED",
	"Failed to perform activation borrow reclaim operation. "
},
new string[] {
	"LM_TS_ACT_RECLAIM_NO_DR_FOUND",
	"No deduction record found for the requested client host. "
},
new string[] {
	"LM_TS_ACT_RECLAIM_LS_TS_NOT_SUPPORTED",
	"The license server does not support trusted storage. "
},
new string[] {
	"LM_TS_SAVE_ERROR",
	"Trusted storage could not be saved. "
},
new string[] {
	"LM_MAXSERVERS",
	"Maximum number of servers reached. "
},
new string[] {
	"LM_LICSRVC_FAILED",
	"License service failed to return VM attributes. "
},
new string[] {
	"LM_NO_VMATTR_PHY_SYS",
	"VM attributes not available on physical machine. "
},
new string[] {
	"LM_LIC_SVC_DISABLED",
	"The FlexNet Licensing Service was found to be disabled. "
},
new string[] {
	"LM_LIC_SVC_NOTINSTALLED",
	"The FlexNet Licensing Service is not installed. "
},
new string[] {
	"LM_LIC_SVC_VER_ERR",
	"The FlexNet Licensing Service version is not as expected. "
},
new string[] {
	"LM_VM_HOSTID_NOT_AVAILABLE",
	"The VM Host ID is not available. "
},
new string[] {
	"LM_COAVAIL_RECONN_NOT_ALL_CNT_AVAIL",
	"Failed to get all requested license(s) in reconnection. "
},
new string[] {
	"LM_COAVAIL_FLAG_NOT_SUPPORTED",
	"The supplied checkout option flag is not supported. "
},
new string[] {
	"LM_COAVAIL_PACKAGE_NOT_SUPPORTED",
	"The checkout-avail flag is not supported with PACKAGE licenses. "
},
new string[] {
	"LM_COAVAIL_UNSUPPORTED",
	"The checkout-avail (COAVAIL) checkout is not supported. "
},
new string[] {
	"LM_ONLY_TS_ALLOWED",
	"Failed to get licenses from trusted storage"
}
};
        /// <summary>
        /// Both methods return this value when the index falls past the last row. Some rows also
        /// store "unknown" as their message, so ErrorMessage's result alone cannot tell an
        /// out-of-range number apart from those rows.
        /// </summary>
        public const string Unused = "unknown";

        /// <summary>
        /// Returns the symbolic name for an error number by reading column 0 of the matching row.
        /// For example, ErrorCode(-4) and ErrorCode(4) both return "MAXUSERS". A number beyond the
        /// table returns Unused.
        /// </summary>
        public static string ErrorCode(int errNo)
        {
            // Folding the sign lets callers pass the negative codes a licensing call reports, so
            // -1 and 1 both select row 1, "NOCONFFILE". Math.Abs throws OverflowException for
            // int.MinValue, because its positive value does not fit in an int, so that one input
            // never reaches the bounds check.
            int idx = Math.Abs(errNo);
            // After Math.Abs the index can't be negative, so only the upper bound needs checking.
            // Without this guard, any number at or beyond errors.Length would throw
            // IndexOutOfRangeException instead of returning "unknown".
            if(idx >= errors.Length) return Unused;
            // Column 0 always exists, because every row is written with two entries.
            return errors[idx][0];
        }

        /// <summary>
        /// Works like ErrorCode, with the same absolute-value indexing and the same fallback, but
        /// reads column 1, the message. For example, ErrorMessage(-4) returns "Licensed number of
        /// users already reached.", and ErrorMessage(0) returns "Success.".
        /// </summary>
        public static string ErrorMessage(int errNo)
        {
            // Uses the same sign folding as ErrorCode, so the name and the message for a given
            // number always come from the same row.
            int idx = Math.Abs(errNo);
            // The same upper-bound guard as in ErrorCode. Both methods return Unused for the same
            // out-of-range numbers.
            if (idx >= errors.Length) return Unused;
            // Column 1 holds the message text. A few messages begin or end with a space, so
            // callers that display or compare them should not assume trimmed text.
            return errors[idx][1];
        }

    }
}
