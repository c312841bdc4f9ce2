/*
 * Converts call-control event messages of two shapes, advEventMsg and standardEventMsg, into a
 * flat CallEvent record that names which device acted, which device was on the other side, and
 * their numbers. Each public entry point first serializes the whole message to JSON for
 * RawMessage. For call events only, it then reads the call state and cause strings and looks them
 * up in a fixed table of state/cause pairs, which decides which named device becomes ThisDevice
 * and which becomes OtherDevice. Device lookup goes through a private helper for each message
 * shape; the helper returns the first device entry with the wanted name and reads its NUMBER,
 * DIALED_DIGITS, NAME and DEVICE_TYPE attributes. An unmatched pair yields a diagnostic
 * UnknownMessage, and exceptions raised while decoding are stored in InternalError instead of
 * being thrown.
 */
using MitelOIGEngine.StandardCCService;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System;
using System.Collections.Generic;

namespace MitelOIGEngine
{
    /// <summary>
    /// Holds only static methods and no fields, so the two entry points can be called from any
    /// thread in any order without shared state between calls.
    /// </summary>
    public class MitelHelper
    {
        /// <summary>
        /// Finds the first device in the array whose name equals deviceType and has an attribute
        /// list, and folds its attributes into one DeviceDetail. Example: for deviceType
        /// "CALLED_DEVICE" and devices [CALLING_DEVICE{NUMBER 100}, CALLED_DEVICE{NAME Desk, NUMBER
        /// 200}], the first entry is skipped by name, and the second gives Name "Desk" and Number
        /// "200".
        /// </summary>
        private static DeviceDetail GetAdvDeviceDetail(advDevice[] devices, string deviceType)
        {
            // A fresh detail is returned even when nothing matches, so callers such as
            // DisplayAdvEvent can read .Number and .Name directly without a null check; on a miss
            // every field keeps its default value.
            DeviceDetail deviceDetail = new DeviceDetail();

            // A null array gives the empty detail described above instead of an exception.
            if (devices != null)
            {
                foreach (var item in devices)
                {
                    // An entry without an attribute list is skipped before its name is checked, so
                    // a same-named entry later in the array can still be the one returned.
                    if (item.deviceAttribute != null)
                    {
                        // The comparison is an exact, case-sensitive match between the string form
                        // of the device name and the requested role, for example "CALLING_DEVICE".
                        if (item.deviceName.ToString().Equals(deviceType))
                        {
                            foreach (var node in item.deviceAttribute)
                            {
                                // NUMBER always overwrites, while DIALED_DIGITS is used only while
                                // Number is still empty. Order [DIALED_DIGITS 555, NUMBER 200]
                                // ends with "200", and [NUMBER 200, DIALED_DIGITS 555] also keeps
                                // "200", so NUMBER wins in either order.
                                if (node.attributeName.ToString().Equals("NUMBER"))
                                {
                                    deviceDetail.Number = node.attributeValue.ToString();
                                }
                                if (string.IsNullOrEmpty(deviceDetail.Number))
                                {
                                    if (node.attributeName.ToString().Equals("DIALED_DIGITS"))
                                    {
                                        deviceDetail.Number = node.attributeValue.ToString();
                                    }
                                }
                                if (node.attributeName.ToString().Equals("NAME"))
                                {
                                    deviceDetail.Name = node.attributeValue.ToString();
                                }
                                if (node.attributeName.ToString().Equals("DEVICE_TYPE"))
                                {
                                    deviceDetail.Device_Type = node.attributeValue.ToString();
                                    // InternalDevice is true only when the DEVICE_TYPE value is
                                    // exactly "INTERNAL_DEVICE_TYPE"; any other value, or no
                                    // DEVICE_TYPE attribute, leaves it at its default.
                                    deviceDetail.InternalDevice = node.attributeValue.ToString().Equals("INTERNAL_DEVICE_TYPE");
                                }
                            }
                            // Stops at the first matching entry, so later entries with the same
                            // role name are ignored.
                            break;
                        }
                    }
                }
            }

            return deviceDetail;
        }

        /// <summary>
        /// Decodes one advanced event into a CallEvent. RawMessage is filled for every event; the
        /// state, cause and device fields are filled only for call events; and exceptions inside
        /// the outer try end up in InternalError.
        /// </summary>
        public static CallEvent DisplayAdvEvent(advEventMsg eventMsg)
        {
            CallEvent callInfo = new CallEvent();
            try
            {
                // The serialization has its own try so that a failure to produce JSON only
                // replaces RawMessage with the error text and does not stop the decoding below.
                try
                {
                    // Null members are left out and enum values are written as their names, which
                    // keeps the logged JSON short and readable.
                    string rawJson = JsonConvert.SerializeObject(eventMsg, new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore, Converters = new List<JsonConverter> { new StringEnumConverter() } });
                    callInfo.RawMessage = "Raw message in Json : " + rawJson;
                }
                catch (Exception rawex)
                {
                    callInfo.RawMessage = rawex.Message;
                }


                // For any other event type the method returns with only RawMessage set.
                if (eventMsg.eventType == advEventType.CALL_EVENT)
                {
                    callInfo.ReceivedEventType = eventMsg.eventType.ToString();
                    // The state and cause are kept as strings because every branch below matches
                    // on exact names such as "ESTABLISHED" and "ANSWERED".
                    callInfo.CallEventType = eventMsg.callEvent.type.ToString();
                    callInfo.CallState = eventMsg.callEvent.callState.ToString();
                    callInfo.EventCause = eventMsg.callEvent.cause.ToString();

                    // Records whether any branch of the state/cause table matched, so that the
                    // diagnostic block at the end runs only for unmatched combinations.
                    bool AnyCase = false;
                    // With no device array, the result carries only the event type, state and
                    // cause: no devices, no numbers and no UnknownMessage, even for an unknown
                    // combination.
                    if (eventMsg.callEvent.device != null)
                    {
                        // The branches are separate ifs, not an else-if chain. All the pairs below
                        // differ, so at most one branch runs; a new pair that overlaps an existing
                        // one would overwrite the devices set by the earlier branch.
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DELIVERED")
                        {
                            // A delivered call maps the caller to ThisDevice and the called party
                            // to OtherDevice, so ActionFromNumber is the caller's number.
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // IDLE matches whatever the cause is. The dropping device is the actor,
                        // and the other side is taken from the connected device.
                        if (callInfo.CallState == "IDLE")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "DROPPED_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;

                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            // The fallback applies only when the connected-device lookup found
                            // neither a number nor a name, which includes the case where no
                            // CONNECTED_DEVICE entry exists. Example: devices
                            // [DROPPED_DEVICE{NUMBER 100}, CONTROLLER_DEVICE{NUMBER 300}] gives
                            // ActionFromNumber "100" and OtherNumber "300".
                            if (string.IsNullOrEmpty(callInfo.OtherDevice.Number) && string.IsNullOrEmpty(callInfo.OtherDevice.Name))
                            {
                                callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            }
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // In this branch the roles are swapped: ActionFromNumber comes from
                        // OtherDevice (the transferred device), and OtherNumber comes from
                        // ThisDevice (the connected device).
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "SUPERVISED_TRANSFER")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        // This branch is swapped as well: the called device's number becomes
                        // ActionFromNumber, while ThisDevice is the connected device and supplies
                        // OtherNumber.
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED_INVOKED")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        // A new call has no peer in this mapping, so OtherDevice is an empty
                        // detail and OtherNumber takes that detail's default Number.
                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "NEW_CALL_INVOKED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }

                        // HARD_HOLD_INVOKED and HARD_HOLD below produce the same mapping: the
                        // holding device acts on the waiting device.
                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD_INVOKED")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "RETRIEVE_INVOKED")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // Same device roles as the HARD_HOLD_INVOKED branch, for the other hold
                        // cause.
                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // A consultation call puts the holding device in ThisDevice, but
                        // ActionFromNumber comes from OtherDevice (the calling device), the same
                        // swapped pattern as the transfer branch.
                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "CONS_CALL_INVOKED")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        // FAILED matches whatever the cause is. Only the controller device is
                        // reported, and the other side is an empty detail.
                        if (callInfo.CallState == "FAILED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // When a conference is invoked, the controller device is the actor and the
                        // called device is the party being added.
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCE_INVOKED")
                        {
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // For the CONFERENCED cause, only the controller is resolved and
                        // OtherDevice is left empty, as in the FAILED branch.
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // REDIRECTED_TO and DIVERTED_ALWAYS_TO below use the same mapping: the
                        // caller against the destination it originally dialled.
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "REDIRECTED_TO")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DIVERTED_ALWAYS_TO")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // For a transfer, ThisDevice is the new destination and OtherDevice is the
                        // transferred device.
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "TRANSFER_INVOKED")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "NEW_DESTINATION_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // REMOTE_PARTY_UPDATE and TRANSFERRED_CALL below both pair the connected
                        // device as actor with the controller device as the other side.
                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "REMOTE_PARTY_UPDATE")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "TRANSFERRED_CALL")
                        {
                            callInfo.ThisDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetAdvDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // For an unmatched state/cause pair, this builds a text dump of all
                        // devices so the new combination can be seen in logs; ThisDevice and
                        // OtherDevice stay unset.
                        if (!AnyCase)
                        {
                            try
                            {
                                // Example start of the dump: "New type STATE : QUEUED CAUSE:NORMAL
                                // " followed by one bracketed group per attribute.
                                callInfo.UnknownMessage = "New type STATE : " + callInfo.CallState + " CAUSE:" + callInfo.EventCause + " ";
                                // Unlike GetAdvDeviceDetail, this loop does not skip entries
                                // without attributes or filter by name; any exception raised here
                                // is handled by the catch below.
                                foreach (var item in eventMsg.callEvent.device)
                                {
                                    foreach (var node in item.deviceAttribute)
                                    {
                                        // The device name is appended once per attribute, not once
                                        // per device. A device with NUMBER and NAME attributes
                                        // yields "[DEVICENAME : X][NUMBER : 100][DEVICENAME :
                                        // X][NAME : Desk]".
                                        callInfo.UnknownMessage += string.Format("[DEVICENAME : {0}]", item.deviceName);
                                        // Only NUMBER, NAME and DEVICE_TYPE values appear in the
                                        // dump; other attribute kinds add just the device-name
                                        // tag.
                                        if (node.attributeName.ToString().Equals("NUMBER"))
                                        {
                                            callInfo.UnknownMessage += "[NUMBER : " + node.attributeValue.ToString() + "]";
                                        }
                                        if (node.attributeName.ToString().Equals("NAME"))
                                        {
                                            callInfo.UnknownMessage += "[NAME : " + node.attributeValue.ToString() + "]";
                                        }
                                        if (node.attributeName.ToString().Equals("DEVICE_TYPE"))
                                        {
                                            callInfo.UnknownMessage += "[DEVICE_TYPE : " + node.attributeValue.ToString() + "]";
                                        }

                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // Assigning instead of appending discards any partial dump, so
                                // after a failure UnknownMessage holds only this text and the
                                // exception message.
                                callInfo.UnknownMessage = "Exception with new type please check the code. " + ex.Message;
                            }
                            
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception in the decoding above, for example when eventMsg itself is null
                // (serializing null does not throw, but reading its eventType does), is caught
                // here. Its message, plus the inner exception's message when there is one, goes
                // into InternalError, and fields set before the failure are kept.
                callInfo.InternalError = ex.Message;
                if (ex.InnerException != null)
                {
                    callInfo.InternalError += " " + ex.InnerException.Message;
                }
            }

            // The caller receives one object whether decoding succeeded, partly succeeded or
            // failed, and has to check InternalError and UnknownMessage to tell which.
            return callInfo;
        }

        /// <summary>
        /// Does the same lookup as GetAdvDeviceDetail for the standard message's device type: the
        /// first entry with an attribute list whose name matches, with NUMBER taking precedence
        /// over DIALED_DIGITS, and an empty detail when the array is null or nothing matches.
        /// </summary>
        private static DeviceDetail GetDeviceDetail(device[] devices, string deviceType)
        {
            DeviceDetail deviceDetail = new DeviceDetail();
            
            if (devices != null)
            {
                foreach (var item in devices)
                {
                    if (item.deviceAttribute != null)
                    {
                        // The role name must match exactly, including case; a miss continues the
                        // scan.
                        if (item.deviceName.ToString().Equals(deviceType))
                        {

                            foreach (var node in item.deviceAttribute)
                            {
                                if (node.attributeName.ToString().Equals("NUMBER"))
                                {
                                    deviceDetail.Number = node.attributeValue.ToString();
                                }
                                // DIALED_DIGITS fills Number only while no earlier attribute has
                                // set it, and a later NUMBER attribute still overwrites it.
                                if (string.IsNullOrEmpty(deviceDetail.Number))
                                {
                                    if (node.attributeName.ToString().Equals("DIALED_DIGITS"))
                                    {
                                        deviceDetail.Number = node.attributeValue.ToString();
                                    }
                                }
                                if (node.attributeName.ToString().Equals("NAME"))
                                {
                                    deviceDetail.Name = node.attributeValue.ToString();
                                }
                                if (node.attributeName.ToString().Equals("DEVICE_TYPE"))
                                {
                                    deviceDetail.Device_Type = node.attributeValue.ToString();
                                    deviceDetail.InternalDevice = node.attributeValue.ToString().Equals("INTERNAL_DEVICE_TYPE");
                                }
                            }
                            // Only the first matching device contributes its attributes.
                            break;
                        }
                    }
                }
            }
         
            return deviceDetail;
        }

        /// <summary>
        /// Mirrors DisplayAdvEvent for standardEventMsg. It uses the same state/cause table, the
        /// same swapped-role branches and the same diagnostic and error handling, but resolves
        /// devices through GetDeviceDetail, so both entry points produce CallEvent values with the
        /// same meaning.
        /// </summary>
        public static CallEvent DisplayEvent(standardEventMsg eventMsg)
        {
            CallEvent callInfo = new CallEvent();
            try
            {
                try
                {
                    // Same JSON settings as the advanced path: null members are left out and enums
                    // are written as names, and a serialization error only replaces RawMessage.
                    string rawJson = JsonConvert.SerializeObject(eventMsg, new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore, Converters = new List<JsonConverter> { new StringEnumConverter() } });
                    callInfo.RawMessage = "Raw message in Json : " + rawJson;
                }
                catch (Exception rawex)
                {
                    callInfo.RawMessage = rawex.Message;
                }
               
                
                // Compared against the standard eventType enum; all non-call events return with
                // only RawMessage filled.
                if (eventMsg.eventType == eventType.CALL_EVENT)
                {
                    callInfo.ReceivedEventType = eventMsg.eventType.ToString();
                    callInfo.CallEventType = eventMsg.callEvent.type.ToString();
                    callInfo.CallState = eventMsg.callEvent.callState.ToString();
                    callInfo.EventCause = eventMsg.callEvent.cause.ToString();

                    bool AnyCase = false;
                    // A missing device array leaves the devices and numbers unset and skips the
                    // unknown-combination dump.
                    if (eventMsg.callEvent.device != null)
                    {
                        // The branches match on exact state/cause pairs, and at most one of them
                        // is true for any event.
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DELIVERED")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // IDLE matches any cause; CONTROLLER_DEVICE is used only when
                        // CONNECTED_DEVICE gave neither a number nor a name.
                        if (callInfo.CallState == "IDLE")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "DROPPED_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;

                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            if (string.IsNullOrEmpty(callInfo.OtherDevice.Number) && string.IsNullOrEmpty(callInfo.OtherDevice.Name))
                            {
                                callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            }
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // Swapped roles: ActionFromNumber is the transferred device's number, not
                        // ThisDevice's.
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "SUPERVISED_TRANSFER")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        // Swapped roles: ActionFromNumber is the called device's number, and the
                        // connected device supplies OtherNumber.
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "NEW_CALL_INVOKED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }

                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "RETRIEVE_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // Swapped roles: ActionFromNumber is the calling device's number, and the
                        // holding device supplies OtherNumber.
                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "CONS_CALL_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;
                            AnyCase = true;
                        }
                        // FAILED matches any cause and reports only the controller device.
                        if (callInfo.CallState == "FAILED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCE_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "REDIRECTED_TO")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DIVERTED_ALWAYS_TO")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // The new destination is the actor and the transferred device is the other
                        // party.
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "TRANSFER_INVOKED")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "NEW_DESTINATION_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "REMOTE_PARTY_UPDATE")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "TRANSFERRED_CALL")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;
                            AnyCase = true;
                        }
                        // Builds the same diagnostic text as the advanced path when no branch
                        // matched.
                        if (!AnyCase)
                        {
                            try
                            {
                                callInfo.UnknownMessage = "New type STATE : " + callInfo.CallState + " CAUSE:" + callInfo.EventCause + " ";
                                foreach (var item in eventMsg.callEvent.device)
                                {
                                    foreach (var node in item.deviceAttribute)
                                    {
                                        // One DEVICENAME tag per attribute, so a device with three
                                        // attributes repeats its name three times.
                                        callInfo.UnknownMessage += string.Format("[DEVICENAME : {0}]", item.deviceName);
                                        if (node.attributeName.ToString().Equals("NUMBER"))
                                        {
                                            callInfo.UnknownMessage += "[NUMBER : " + node.attributeValue.ToString() + "]";
                                        }
                                        if (node.attributeName.ToString().Equals("NAME"))
                                        {
                                            callInfo.UnknownMessage += "[NAME : " + node.attributeValue.ToString() + "]";
                                        }
                                        if (node.attributeName.ToString().Equals("DEVICE_TYPE"))
                                        {
                                            callInfo.UnknownMessage += "[DEVICE_TYPE : " + node.attributeValue.ToString() + "]";
                                        }

                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // A failure while building the dump replaces the partial text
                                // rather than appending to it.
                                callInfo.UnknownMessage = "Exception with new type please check the code. " + ex.Message;
                            }
                            
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Keeps the outer and inner exception messages, separated by a space, in
                // InternalError; fields set before the failure remain in the returned object.
                callInfo.InternalError = ex.Message;
                if (ex.InnerException != null)
                {
                    callInfo.InternalError += " " + ex.InnerException.Message;
                }
            }

            return callInfo;
        }
    }
}
