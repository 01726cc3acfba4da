''' <summary>
''' Collects the shared numeric codes as enums nested in one class, so callers write
''' Enums.PhoneStatus, Enums.ResponseStatus, Enums.Sync.RequestType and so on. The SkipListValue
''' names also serve as text: AprSkipParam matches a skip-list value against them
''' case-insensitively, and SetAprSkipValue writes the chosen name back in upper case.
''' </summary>
Public Class Enums
	''' <summary>
	''' NotSet is -1 rather than 0, so a PhoneStatus field that is never assigned defaults to 0,
	''' which is Registered, not NotSet.
	''' </summary>
	Public Enum PhoneStatus
		NotSet = -1
		Registered = 0
		Unregistered = 1
		Banned = 2
	End Enum

	''' <summary>
	''' NotSet is 0, the default of an unassigned field, so any real outcome is nonzero; the other
	''' codes fall into the numeric bands that the inline banners mark.
	''' </summary>
	Public Enum ResponseStatus
		NotSet = 0
		TryCatch = 1001

		AES_decryption_exception = 1005
		Not_allowed_to_use_this_service = 1009
		Empty_session_id = 1011
		Empty_LICID = 1013
		EmptyCustomerNumber = 1015
		EmptyLicenseKey = 1017
		Profile_not_found = 1021
		Empty_brand_id = 1023
		Profile_no_more_valid = 1025
		Wrong_parent_window = 1031

		Empty_phone_id = 2021
		Customer_does_not_match = 2023
		Phone_license_combination_not_found = 2025

		'' ##############################
		'' # no searchable combination into db >=  2150 and < 2200
		'' ##############################
		Scheme_does_not_match = 2151
		Scheme_brand_id_has_a_wrong_format = 2171
		Scheme_brand_id_has_a_negative_value = 2173

		'' ##############################
		'' # license generation errors > 2275 
		'' ##############################
		Brand_id_is_not_authorized = 2277
		No_corresponding_license_found_into_db = 2279
		Brand_has_already_a_key = 2281
		Could_not_save_license_into_db = 2307
		Could_not_load_APR_template = 2309

		Error_while_generating_license = 2313
		'' ##############################
		'' # license errors > 3010 = license's error 
		'' ##############################
		License_is_not_active = 3031
		License_has_been_deleted = 3032
		License_counter_0_cause_of_update = 3041
		License_is_expired = 3051
		Max_number_of_licenses_reached = 3061

		'' ##############################
		'' # banned phone sub-case errors > 4010  
		'' ##############################
		Phone_banned = 4011


		'' ############################################################
		'' # activation/deactivation table cases  = 5000 /cloud/
		'' ############################################################
		Activation_status_not_registered = 5001

		'' ############################################################
		'' # general phone status > 9000
		'' ############################################################
		Phone_new_registeration_succeeded = 9001
		Phone_already_registered = 9003
		Phone_reregisteration_succeeded = 9005

		Phone_deregisteration_succeeded = 9201
		Phone_already_deregistered = 9203

		Activation_status_registered = 9501

		Phone_set_to_basic_mode = 9666
		Phone_set_to_demo_mode = 9999
	End Enum

	''' <summary>
	''' NOK is 0, so a value that is never assigned reads as a failed validation.
	''' </summary>
	Public Enum ResponseValidateStatus
		NOK = 0
		OK = 1
	End Enum

	''' <summary>
	''' Values are not contiguous: 7 and 10 to 20 have no member, and Enum.IsDefined returns False
	''' for them.
	''' </summary>
	Public Enum ServiceRequestType
		NotSet = 0
		request_license = 1
		update_license = 2
		remove_license = 3
		request_shop_customer_license_codes = 4
		create_shop_customer_license_code = 5
		decrease_shop_customer_license_counter = 6
		terminate_license = 8
		cancel_termination = 9
		reset_license = 21
	End Enum

	''' <summary>
	''' Register reasons use 11 to 15, manual and automatic unregister reasons 21 to 23, validation
	''' unregister reasons 31 to 49 and the poll reason 51, with one API reason at 76.
	''' </summary>
	Public Enum RegUnregReason
		NotSet = 0
		Register_Manual = 11
		Register_Auto_Trial = 12
		Register_Manual_Trial = 13
		Register_Auto_dalmeTro = 15
		Unregister_Manual = 21
		Unregister_Auto_TrialExpired = 22
		Unregister_Auto_Expired = 23
		Unregister_Auto_LicenseCount = 23
		Unregister_Auto_NoPhoneStatusFound = 23
		Validation_Unregister_empty_scheme_guid = 31
		Validation_Unregister_empty_computer_id = 32
		Validation_Unregister_empty_license_key = 33
		Validation_Unregister_wrong_license_key = 34
		Validation_Unregister_no_scheme_found_in_db = 35
		Validation_Unregister_expired_scheme = 36
		Validation_Unregister_license_key_does_not_match_to_scheme = 37
		Validation_Unregister_license_is_not_Active = 38
		Validation_Unregister_no_phone_registered = 39
		Validation_Unregister_phone_deregistered = 40
		Validation_Unregister_phone_banned = 41
		Validation_Unregister_license_expired = 42
		Validation_Unregister_license_has_been_deleted = 47
		Validation_Unregister_could_not_decrypt_str = 49
		Poll_Unregister_phone_unregitered = 51
		Services_API_v_1_8_Unregister_PhoneId = 76
	End Enum

	''' <summary>
	''' AprSkipParam leaves NotSet when a skip-list value matches no name, and SetAprSkipValue
	''' ignores a request to set NotSet; every other name is stored upper-cased, e.g. NEVER.
	''' </summary>
	Public Enum SkipListValue
		NotSet = 0
		ALWAYS = 1
		NEVER = 2
		EXISTS = 3
		NOEXISTS = 4
		DEFAULTVALUE = 5
	End Enum

    ''' <summary>
    ''' Request and response kinds are separate enums, so a numeric sync code is only meaningful
    ''' together with the enum it is read as.
    ''' </summary>
    Public Class Sync
        Public Enum SyncType
            PhoneLicenses = 151
        End Enum

        Public Enum RequestType
            SendLicensesSyncRequest = 111
            ReceiveLicensesSyncRequest = 121
            SendOneLicenseSyncRequest = 211
            ReceiveOneLicenseSyncRequest = 221
            SendLicenseRemovalRequest = 311
            ReceiveLicenseRemovalRequest = 321
            SendLicenseResetRequest = 438
        End Enum

        Public Enum ResponseType
            SendLicensesSyncResponse = 131
            ReceiveLicensesSyncResponse = 141
            SendOneLicenseSyncResponse = 231
            ReceiveOneLicenseSyncResponse = 241
        End Enum
    End Class
End Class
