using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Text;
using System.Threading;

namespace BellaLin.Framework.Net5.Pagers
{
    /// <summary>
    /// Frames text between a start byte and an end byte and writes it to a serial port.
    /// </summary>
    public class PagerTransmitter
    {
        private SerialPort _port;

        //Commonly found values in pager prtocol messages
        private byte _startOfMessage;    // ^y
        private byte _capitalR;
        private byte _endOfMessage;  // ^x
        private byte _controlByte;

        public int ComPortNumber { get; set; }

        /// <summary>
        ///  Transmission received so far. TRUE if no data received yet
        /// </summary>
        public bool FirstMessage { get; set; }

        public event EventHandler<string> OnChange;

        public PagerTransmitter()
        {
            Class_Initialize();
        }

        /* Class initializer and terminator subs */
        private void  Class_Initialize()
        {
            // SendMessageToPager writes these bytes around every message; changing them changes
            // the frame on the wire.
            _startOfMessage = 0x19;
            _capitalR = 0x52;
            _endOfMessage = 0x18;
            _controlByte = 0x8a;

            _port = new SerialPort("COM1", 9200, Parity.None, 8, StopBits.One);

        }

        private void  Class_Terminate()
        {
            // close active ports
            if (_port.IsOpen)
            {
                _port.Close();
            }
        }

        /// <summary>
        /// Detect transmitter and open API port
        /// Sets ComPortNumber
        /// Returns True if All OK.
        /// </summary>
        /// <returns></returns>
        public bool Init()
        {
            int pcomPort = 0;

            _port = DetectTransmitter();

            // Close current port - temp. Reopened at end of procedure
            if (_port.IsOpen)
            {
                // SerialPort throws InvalidOperationException when ReadBufferSize is set on an
                // open port, so the port is closed before it is configured.
                _port.Close();
            }

            // Go ahead and open port if we found a transmitter
            if (pcomPort > 0 && !_port.IsOpen)
            {
                _port.ReadBufferSize = 10;
                _port.Handshake = Handshake.None;
                // DataReceived is raised only once 7 bytes are waiting in the buffer.
                _port.ReceivedBytesThreshold = 7;
                _port.RtsEnable = true;
                _port.Open();
            }

            ComPortNumber = pcomPort;

            // True only when a transmitter was found and its port is open.
            return _port.IsOpen;
        }

        /// <summary>
        /// Send a message to a POCSAG pager (Refer to documentation of protocol for an in depth description of protocol)
        /// </summary>
        /// <param name="address">Address of pager</param>
        /// <param name="message">Message to send</param>
        /// <returns></returns>
        public string SendMessageToPager(string address, string message)
        {
            var addressEncoded = Encoding.UTF8.GetBytes(address);
            var messageEncoded = Encoding.UTF8.GetBytes(message);

            // Frame layout: start byte, 'R', address, control byte, message, end byte. Address
            // "123" and message "HI" give 19 52 31 32 33 8A 48 49 18. Text is UTF-8, so a
            // non-ASCII character takes more than one byte.
            var formedMessage = new List<byte>() { _startOfMessage, _capitalR };

            formedMessage.AddRange(addressEncoded);
            formedMessage.Add(_controlByte);
            formedMessage.AddRange(messageEncoded);

            formedMessage.Add(_endOfMessage);

            var formedMessageArray = formedMessage.ToArray();

            // Send message to serial port
            _port.Write(formedMessageArray, 0, formedMessageArray.Length);

            // Gives the reply time to arrive. ReadExisting does not wait and returns "" when
            // nothing has been received.
            Thread.Sleep(500);

            // Check for response
            return  _port.ReadExisting();
        }

        // Returns a serial port for the pager transmitter.
        public SerialPort DetectTransmitter()
        {
            // Returns a closed port with the SerialPort defaults and no further settings.
            return new SerialPort();
        }

        string NormalizeSpaces(string s)
        {
            return s;
        }
    }
}
