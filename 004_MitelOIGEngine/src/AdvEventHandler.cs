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
            try
            {

                advHandleEventResponse response = new advHandleEventResponse();
                advHandleEventResponse1 responseToSend = new advHandleEventResponse1();
                responseToSend.advHandleEventResponse = response;
                response.@return = true;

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
            DeviceDetail info = new DeviceDetail();
            if (devices != null)
            {
                foreach (var item in devices)
                {
                    if (item.deviceAttribute != null)
                    {
                        if (item.deviceName.ToString().Equals(deviceType))
                        {
                            foreach (advEventMsgCallEventDeviceDeviceAttribute deviceAttribut in item.deviceAttribute)
                            {
                                if (deviceAttribut.attributeName.ToString().Equals("NUMBER"))
                                {
                                    info.Number = deviceAttribut.attributeValue.ToString();
                                }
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
                            break;
                        }
                    }
                }
            }

            return info;
        }







        public CallEvent DisplayEvent(advEventMsg eventMsg)
        {
            CallEvent welcomeScreen = new CallEvent();

            try
            {
                try
                {
                    string rawJsonString = Newtonsoft.Json.JsonConvert.SerializeObject(eventMsg, Newtonsoft.Json.Formatting.None,
                        new Newtonsoft.Json.JsonSerializerSettings
                        {
                            Converters = new System.Collections.Generic.List<Newtonsoft.Json.JsonConverter>
                            {
                                new Newtonsoft.Json.Converters.StringEnumConverter()
                            },
                            NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore
                        });

                    welcomeScreen.RawMessage = "Raw message in Json : " + rawJsonString;
                }
                catch (Exception ex)
                {
                    welcomeScreen.RawMessage = ex.Message;
                }


                if (eventMsg.eventType == advEventMsgEventType.CALL_EVENT)
                {

                    welcomeScreen.ReceivedEventType = eventMsg.eventType.ToString();
                    welcomeScreen.CallEventType = eventMsg.callEvent.type.ToString();
                    welcomeScreen.CallState = eventMsg.callEvent.callState.ToString();
                    welcomeScreen.EventCause = eventMsg.callEvent.cause.ToString();

                    bool isSolved = false;

                    if (eventMsg.callEvent.device != null)
                    {
                        //CALLING_DEVICE calls with the destination CALLED_DEVICE
                        if (welcomeScreen.CallState == "DELIVERED" && welcomeScreen.EventCause == "DELIVERED")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }

                        //CALLING_DEVICE calling action is accepted by the destination CONNECTED_DEVICE
                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "ANSWERED")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        //IDLE means : this call hangup.
                        //To which CONNECTED_DEVICE did it hang up ? For the info
                        if (welcomeScreen.CallState == "IDLE")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "DROPPED_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;

                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");

                            if (String.IsNullOrEmpty(welcomeScreen.OtherDevice.Number) && String.IsNullOrEmpty(welcomeScreen.OtherDevice.Name))
                            {
                                welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            }

                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        //CONNECTED_DEVICE performs a supervised transfer to TRANSFERRED_DEVICE
                        //TRANSFERRED_DEVICE = destination for the transfer
                        //ActionFromNumber is the number of the phone responsable of the event
                        //OtherNumber is the device at the receiving end of the event
                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "SUPERVISED_TRANSFER")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.OtherDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.ThisDevice.Number;

                            isSolved = true;
                        }



                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "ANSWERED_INVOKED")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE");
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.OtherDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.ThisDevice.Number;

                            isSolved = true;
                        }

                        if (welcomeScreen.CallState == "ORIGINATED" && welcomeScreen.EventCause == "NEW_CALL_INVOKED")
                        {
                            welcomeScreen.OtherDevice = new DeviceDetail();
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }

                        if (welcomeScreen.CallState == "HELD" && welcomeScreen.EventCause == "HARD_HOLD_INVOKED")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "RETRIEVE_INVOKED")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "HELD" && welcomeScreen.EventCause == "HARD_HOLD")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "WAITING_DEVICE");
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "ORIGINATED" && welcomeScreen.EventCause == "CONS_CALL_INVOKED")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "HOLDING_DEVICE");

                            welcomeScreen.ActionFromNumber = welcomeScreen.OtherDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.ThisDevice.Number;

                            isSolved = true;
                        }

                        if (welcomeScreen.CallState == "FAILED")
                        {
                            welcomeScreen.OtherDevice = new DeviceDetail();
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }



                        //An ESTABLISHED and a CONFERENCE_INVOKE event occur at different time for a conference.
                        //If treatment is done at the time on basis of each event, to get an position update
                        //on the end of the conference, the existence either event has to be tracked for each call leg.
                        //In this code only the manager subscribed in the correlator gets the members positions.
                        //CALLED_DEVICE is the controller of the call. CONTROLLER_DEVICE is the phone
                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "CONFERENCE_INVOKED")
                        {
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLED_DEVICE"); //Controller for the current action
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }

                        /*
                         * The event CONFERENCED is a confirmation event about the conference perhaps we want to mute this event
                         * to not confuse our progmram
                          */
                        if (welcomeScreen.CallState == "ESTABLISHED" && welcomeScreen.EventCause == "CONFERENCED")
                        {
                            welcomeScreen.OtherDevice = new DeviceDetail(); //This is a confirmation event we may want to discard this information in
                                                                            //to our main program or discard it at this level
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "DELIVERED" && welcomeScreen.EventCause == "REDIRECTED_TO")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "DELIVERED" && welcomeScreen.EventCause == "DIVERTED_ALWAYS_TO")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CALLING_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "ORIGINAL_DESTINATION_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }



                        //CONNECTED_DEVICE makes a transfer to DESTINATION_DEVICE
                        //NEW_DESTINATION_DEVICE = destination for the transfer
                        //ActionFromNumber is the number of the phone responsable of the event
                        //OtherNumber is the device at the receiving end of the event
                        if (welcomeScreen.CallState == "DELIVERED" && welcomeScreen.EventCause == "TRANSFER_INVOKED")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "NEW_DESTINATION_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "TRANSFERRED_DEVICE");

                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "RECEIVED" && welcomeScreen.EventCause == "REMOTE_PARTY_UPDATE")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");
                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }


                        if (welcomeScreen.CallState == "RECEIVED" && welcomeScreen.EventCause == "TRANSFERRED_CALL")
                        {
                            welcomeScreen.ThisDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONNECTED_DEVICE");
                            welcomeScreen.OtherDevice = GetDeviceDetail(eventMsg.callEvent.device, "CONTROLLER_DEVICE");

                            welcomeScreen.ActionFromNumber = welcomeScreen.ThisDevice.Number;
                            welcomeScreen.OtherNumber = welcomeScreen.OtherDevice.Number;

                            isSolved = true;
                        }





                        //If no rules does apply
                        if (!isSolved)
                        {
                            try
                            {
                                welcomeScreen.UnknownMessage = "New type STATE : " + welcomeScreen.CallState + " CAUSE:" + welcomeScreen.EventCause + " ";
                                foreach (advEventMsgCallEventDevice deviceRow in eventMsg.callEvent.device)
                                {
                                    foreach (advEventMsgCallEventDeviceDeviceAttribute deviceAttribut in deviceRow.deviceAttribute)
                                    {
                                        welcomeScreen.UnknownMessage += ($@"[DEVICENAME : {deviceRow.deviceName}]");

                                        if (deviceAttribut.attributeName.ToString().Equals("NUMBER"))
                                        {
                                            welcomeScreen.UnknownMessage += "[NUMBER : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                        if (deviceAttribut.attributeName.ToString().Equals("NAME"))
                                        {
                                            welcomeScreen.UnknownMessage += "[NAME : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                        if (deviceAttribut.attributeName.ToString().Equals("DEVICE_TYPE"))
                                        {
                                            welcomeScreen.UnknownMessage += "[DEVICE_TYPE : " + deviceAttribut.attributeValue.ToString() + "]";
                                        }
                                    }
                                }

                            }
                            catch (Exception ex)
                            {
                                welcomeScreen.UnknownMessage = "Exception with new type please check the code. " + ex.Message;
                            }



                        }






                    }





                }

            }
            catch (Exception ex)
            {

                welcomeScreen.InternalError = ex.Message;
                if (ex.InnerException != null)
                {
                    welcomeScreen.InternalError += " " + ex.InnerException.Message;
                }
            }

            return welcomeScreen;
        }



    }
}
