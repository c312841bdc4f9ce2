using System;
using System.Collections.Generic;

namespace MitelOIGEngine
{
    /// <summary>
    /// This Class Holds a Phone Device Detail
    /// </summary>
    public class DeviceDetail
    {
        /// <summary>
        /// Name and Number start empty, not null; Device_Type is left null.
        /// </summary>
        public DeviceDetail()
        {
            this.Name = "";
            this.Number = "";
            this.InternalDevice = false;
        }

        /// <summary>
        /// Name of Device
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Number of Device - Can also be a blank 
        /// </summary>
        public string Number { get; set; }

        /// <summary>
        /// Device Type - Extension, Queue, Group, IVRS
        /// </summary>
        public string Device_Type { get; set; }

        /// <summary>
        /// Is this an Internal Device
        /// </summary>
        public Boolean InternalDevice { get; set; }

    }
}
