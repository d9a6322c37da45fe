using System;

namespace Telbebex.Hardware.USB.Classes.Messaging
{
    /// <summary>
    /// The output report that carries one dongle query: report ID 0, then the query's bytes.
    /// </summary>
    public class CommandMessage : IMessage
    {
        private const byte ReportID = 0;
        private readonly byte[] m_MessageData;

        public CommandMessage(byte[] query)
        {
            m_MessageData = new byte[query.Length + 1];
            m_MessageData[0] = ReportID;
            Array.Copy(query, 0, m_MessageData, 1, query.Length);
        }

        public byte[] MessageData
        {
            get { return m_MessageData; }
        }
    }
}
