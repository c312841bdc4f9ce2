/*
 * Receives advanced call-control events from the gateway through the service interface, turns each
 * one into a CallEvent, and passes it to OIGController.ProcessEventMethod before replying.
 * advHandleEvent builds the reply, calls DisplayEvent, and hands the result to the controller.
 * DisplayEvent records the whole message as JSON. For call events it copies state and cause as
 * strings and matches the pair against a fixed set of rules. Each rule picks two named device
 * entries through GetDeviceDetail and fills ThisDevice, OtherDevice, ActionFromNumber and
 * OtherNumber from them. A pair no rule covers is summarised in UnknownMessage instead.
 */
using MitelOIGEngine.AdvEventHandlerService;
using System;

namespace MitelOIGEngine
{
    /// <summary>
    /// advHandleEvent processing
    /// </summary>
    public class AdvEventHandler : AdvEventHandlerCCServicePortType
    {


        /// <summary>
        /// Process Advanced Events
        /// </summary>
        public advHandleEventResponse1 advHandleEvent(advHandleEventRequest advEventMsg)
        {
            // The whole handler is wrapped so that no exception reaches the service host. Parsing,
            // rule matching and the controller call all run before the reply is returned. So the
            // gateway's answer waits until ProcessEventMethod has finished.
            try
            {

                advHandleEventResponse response = new advHandleEventResponse();
                advHandleEventResponse1 responseToSend = new advHandleEventResponse1();
                responseToSend.advHandleEventResponse = response;
                // The success flag is set before processing starts. This reply object is only
                // returned if nothing below throws, so a returned true means the controller call
                // completed.
                response.@return = true;

                // A null request, or a null advHandleEvent inside it, throws a
                // NullReferenceException here and ends in the catch branch. DisplayEvent itself
                // never throws, because it stores its own failures in the CallEvent.
                OIGController.ProcessEventMethod(DisplayEvent(advEventMsg.advHandleEvent.@event));

                return responseToSend;
            }
            catch (Exception ex)
            {
                //Avoids sending an empty response to the gateway.
                return new advHandleEventResponse1();
            }

        }


        
        /// <summary>
        /// Parses incomming message for device informations
        /// </summary>
        private DeviceDetail GetDeviceDetail(advEventMsgCallEventDevice[] devices, string deviceType)
        {
            // Finds the first entry in devices whose deviceName text equals deviceType (ordinal,
            // case-sensitive), and reads its NUMBER, NAME and DEVICE_TYPE attributes into a new
            // DeviceDetail. A null array, or no matching entry with attributes, returns an empty
            // DeviceDetail. Callers rely on that: they test its Number and Name for emptiness
            // rather than for null.
            DeviceDetail info = new DeviceDetail();
            if (devices != null)
            {
                foreach (var item in devices)
                {
                    // An entry with a null attribute list is skipped even if its name matches. A
                    // later entry with the same name can then still be used.
                    if (item.deviceAttribute != null)
                    {
                        // deviceName is compared through its ToString text, so deviceType must be
                        // spelled exactly as that text, for example "CALLING_DEVICE".
                        if (item.deviceName.ToString().Equals(deviceType))
                        {
                            foreach (advEventMsgCallEventDeviceDeviceAttribute deviceAttribut in item.deviceAttribute)
                            {
                                if (deviceAttribut.attributeName.ToString().Equals("NUMBER"))
                                {
                                    info.Number = deviceAttribut.attributeValue.ToString();
                                }
                                // DIALED_DIGITS only fills Number while no non-empty number has
                                // been read yet, and a later NUMBER still overwrites it. With
                                // attributes [DIALED_DIGITS=5551, NUMBER=201] the result is 201.
                                // With [NUMBER=201, DIALED_DIGITS=5551] it also stays 201. With
                                // [NUMBER="", DIALED_DIGITS=5551] it becomes 5551.
                                if (String.IsNullOrEmpty(info.Number))
                                {
                                    if (deviceAttribut.attributeName.ToString().Equals("DIALED_DIGITS"))
                                    {
                                        info.Number = deviceAttribut.attributeValue.ToString();
                                    }
                                }

                                if (deviceAttribut.attributeName.ToString().Equals("NAME"))
                                {
                                    info.Name = deviceAttribut.attributeValue.ToString();
                                }
                                if (deviceAttribut.attributeName.ToString().Equals("DEVICE_TYPE"))
                                {
                                    info.Device_Type = deviceAttribut.attributeValue.ToString();
                                    // InternalDevice is true only for the exact value
                                    // INTERNAL_DEVICE_TYPE. If several DEVICE_TYPE attributes
                                    // appear, the last one decides both Device_Type and
                                    // InternalDevice.
                                    if (deviceAttribut.attributeValue.ToString().Equals("INTERNAL_DEVICE_TYPE"))
                                    {
                                        info.InternalDevice = true;

                                    }
                                    else
                                    {
                                        info.InternalDevice = false;
                                    }

                                }


                            }
                            // Stops after the first matching entry with attributes, so duplicate
                            // device names later in the array are ignored.
                            break;
                        }
                    }
                }
            }

            // When nothing matched, every field of info keeps the default that DeviceDetail gives
            // it.
            return info;
        }







        /// <summary>
        /// Converts one gateway message into a CallEvent and never throws. Errors go into
        /// RawMessage, UnknownMessage or InternalError depending on where they happen. The rule
        /// branches below are separate if statements, not else-if. Every state/cause pair they test
        /// is distinct, and IDLE and FAILED accept any cause but appear nowhere else, so at most
        /// one branch runs. A new branch that overlaps an existing pair would silently overwrite
        /// the device fields.
        /// </summary>
        public CallEvent DisplayEvent(advEventMsg eventMsg)
        {
            CallEvent callInfo = new CallEvent();

            try
            {
                try
                {
                    // StringEnumConverter writes enum values by name instead of number, and null
                    // members are left out, so the logged JSON shows only fields the gateway
                    // actually sent.
                    string rawJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(eventMsg, Newtonsoft.Json.Formatting.None,
                        new Newtonsoft.Json.JsonSerializerSettings
                        {
                            Converters = new System.Collections.Generic.List<Newtonsoft.Json.JsonConverter>
                            {
                                new Newtonsoft.Json.Converters.StringEnumConverter()
                            },
                            NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
                        });

                    callInfo.RawMessage = "Raw message in Json : " + rawJsonString;
                }
                catch (Exception ex)
                {
                    // A serialization failure only replaces the raw text with the exception
                    // message. Rule matching still goes ahead.
                    callInfo.RawMessage = ex.Message;
                }


                // Any eventType other than CALL_EVENT returns a CallEvent carrying only
                // RawMessage. The state, cause and device fields are left unset.
                if (eventMsg.eventType == advEventMsgEventType.CALL_EVENT)
                {

                    // The enum values become strings here, and every rule below compares these
                    // strings. A cause name that does not match exactly will therefore fall
                    // through to the unknown-message path.
                    callInfo.ReceivedEventType = eventMsg.eventType.ToString();
                    callInfo.CallEventType = eventMsg.callEvent.type.ToString();
                    callInfo.CallState = eventMsg.callEvent.callState.ToString();
                    callInfo.EventCause = eventMsg.callEvent.cause.ToString();

                    // Tracks whether any rule matched, so the fallback summary below is only built
                    // for pairs no rule covers.
                    bool isSolved = false;

                    // With a null device array, none of the rules and not even the fallback
                    // summary run. The result then has the four string fields but no device data
                    // and no UnknownMessage.
                    if (eventMsg.callEvent.device != null)
                    {
                        //CALLING_DEVICE calls with the destination CALLED_DEVICE
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DELIVERED")
                        {
                            // Here the caller is ThisDevice and the callee is OtherDevice. A
                            // device missing from the event leaves its number empty rather than
                            // failing.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }

                        //CALLING_DEVICE calling action is accepted by the destination CONNECTED_DEVICE
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        //IDLE means : this call hangup.
                        //To which CONNECTED_DEVICE did it hang up ? For the info
                        if (callInfo.CallState == "IDLE")
                        {
                            // Matches IDLE with any cause. The device that dropped the call is
                            // always ThisDevice and the source of ActionFromNumber.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "DROPPED_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;

                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            // A CONNECTED_DEVICE that was absent comes back with empty Number and
                            // Name. Only then is the peer taken from CONTROLLER_DEVICE instead, so
                            // an existing connected peer always takes precedence.
                            if (String.IsNullOrEmpty(callInfo.OtherDevice.Number) && String.IsNullOrEmpty(callInfo.OtherDevice.Name))
                            {
                                callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            }

                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        //CONNECTED_DEVICE performs a supervised transfer to TRANSFERRED_DEVICE
                        //TRANSFERRED_DEVICE = destination for the transfer
                        //ActionFromNumber is the number of the phone responsable of the event
                        //OtherNumber is the device at the receiving end of the event
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "SUPERVISED_TRANSFER")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");
                            // Roles are swapped relative to the property names. ActionFromNumber
                            // comes from OtherDevice (TRANSFERRED_DEVICE) and OtherNumber from
                            // ThisDevice (CONNECTED_DEVICE).
                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;

                            isSolved = true;
                        }



                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "ANSWERED_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            // As in the supervised-transfer rule, ActionFromNumber is taken from
                            // OtherDevice (CALLED_DEVICE), not from ThisDevice.
                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;

                            isSolved = true;
                        }

                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "NEW_CALL_INVOKED")
                        {
                            // A new call has no peer yet. OtherDevice is a fresh DeviceDetail, so
                            // OtherNumber receives that object's default Number.
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }

                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD_INVOKED")
                        {
                            // HARD_HOLD_INVOKED and the HARD_HOLD rule further down map devices
                            // identically: HOLDING_DEVICE acts and WAITING_DEVICE is the peer.
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "RETRIEVE_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            // On retrieve, CALLING_DEVICE is treated as the acting device and
                            // CONNECTED_DEVICE as the peer.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "HELD" && callInfo.EventCause == "HARD_HOLD")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "ORIGINATED" && callInfo.EventCause == "CONS_CALL_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            // ActionFromNumber comes from OtherDevice (CALLING_DEVICE), while the
                            // holding party supplies OtherNumber.
                            callInfo.ActionFromNumber = callInfo.OtherDevice.Number;
                            callInfo.OtherNumber = callInfo.ThisDevice.Number;

                            isSolved = true;
                        }

                        // Matches FAILED with any cause. Only CONTROLLER_DEVICE is read, and the
                        // peer is left as an empty DeviceDetail.
                        if (callInfo.CallState == "FAILED")
                        {
                            callInfo.OtherDevice = new DeviceDetail();
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }



                        //An ESTABLISHED and a CONFERENCE_INVOKE event occur at different time for a conference.
                        //If treatment is done at the time on basis of each event, to get an position update
                        //on the end of the conference, the existence either event has to be tracked for each call leg.
                        //In this code only the manager subscribed in the correlator gets the members positions.
                        //CALLED_DEVICE is the controller of the call. CONTROLLER_DEVICE is the phone
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCE_INVOKED")
                        {
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE"); //Controller for the current action
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            // The phone (CONTROLLER_DEVICE) is reported as the actor and the
                            // call's controller (CALLED_DEVICE) as the other number.
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }

                        /*
                         * The event CONFERENCED is a confirmation event about the conference perhaps we want to mute this event
                         * to not confuse our progmram
                          */
                        if (callInfo.CallState == "ESTABLISHED" && callInfo.EventCause == "CONFERENCED")
                        {
                            callInfo.OtherDevice = new DeviceDetail(); //This is a confirmation event we may want to discard this information in
                                                                            //to our main program or discard it at this level
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            // Only the controller's number is reported. OtherNumber takes the
                            // default Number of the empty detail set just above.
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "REDIRECTED_TO")
                        {
                            // REDIRECTED_TO and DIVERTED_ALWAYS_TO, below, use the same mapping.
                            // The caller is ThisDevice, and the destination originally dialled is
                            // OtherDevice.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "DIVERTED_ALWAYS_TO")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }



                        //CONNECTED_DEVICE makes a transfer to DESTINATION_DEVICE
                        //NEW_DESTINATION_DEVICE = destination for the transfer
                        //ActionFromNumber is the number of the phone responsable of the event
                        //OtherNumber is the device at the receiving end of the event
                        if (callInfo.CallState == "DELIVERED" && callInfo.EventCause == "TRANSFER_INVOKED")
                        {
                            // The new destination of the transfer is reported as the actor, and
                            // the party being transferred as the other number.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "NEW_DESTINATION_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "REMOTE_PARTY_UPDATE")
                        {
                            // REMOTE_PARTY_UPDATE and TRANSFERRED_CALL, below, share this mapping:
                            // CONNECTED_DEVICE acts and CONTROLLER_DEVICE is the peer.
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (callInfo.CallState == "RECEIVED" && callInfo.EventCause == "TRANSFERRED_CALL")
                        {
                            callInfo.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            callInfo.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            callInfo.ActionFromNumber = callInfo.ThisDevice.Number;
                            callInfo.OtherNumber = callInfo.OtherDevice.Number;

                            isSolved = true;
                        }





                        //If no rules does apply
                        if (!isSolved)
                        {
                            try
                            {
                                // Builds a readable dump of the unmatched state/cause pair and
                                // every device's NUMBER, NAME and DEVICE_TYPE attributes, so that
                                // new event kinds can be inspected.
                                callInfo.UnknownMessage = "New type STATE : " + callInfo.CallState + " CAUSE:" + callInfo.EventCause + " ";
                                foreach (advEventMsgCallEventDevice deviceRow in eventMsg.callEvent.device)
                                {
                                    foreach (advEventMsgCallEventDeviceDeviceAttribute deviceAttribut in deviceRow.deviceAttribute)
                                    {
                                        // The device tag is appended once per attribute, not once
                                        // per device. For example, a CALLING_DEVICE row with
                                        // NUMBER=201 and NAME=Desk gives "[DEVICENAME :
                                        // CALLING_DEVICE][NUMBER : 201][DEVICENAME :
                                        // CALLING_DEVICE][NAME : Desk]".
                                        callInfo.UnknownMessage += ($@"[DEVICENAME : {deviceRow.deviceName}]");

                                        if (deviceAttribut.attributeName.ToString().Equals("NUMBER"))
                                        {
                                            callInfo.UnknownMessage += "[NUMBER : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                        if (deviceAttribut.attributeName.ToString().Equals("NAME"))
                                        {
                                            callInfo.UnknownMessage += "[NAME : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                        if (deviceAttribut.attributeName.ToString().Equals("DEVICE_TYPE"))
                                        {
                                            callInfo.UnknownMessage += "[DEVICE_TYPE : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                    }
                                }

                            }
                            catch (Exception ex)
                            {
                                // A failure here, such as a device row with a null attribute list,
                                // discards the partial summary and keeps only the exception
                                // message.
                                callInfo.UnknownMessage = "Exception with new type please check the code. " + ex.Message;
                            }



                        }






                    }





                }

            }
            catch (Exception ex)
            {

                // Reached when the message or its callEvent is null, or when any other step
                // outside the inner handlers throws. The outer and inner exception messages are
                // joined with a space.
                callInfo.InternalError = ex.Message;
                if (ex.InnerException != null)
                {
                    callInfo.InternalError += " " + ex.InnerException.Message;
                }
            }

            // Always returns a CallEvent object; what it contains depends on how far processing
            // got.
            return callInfo;
        }



    }
}
