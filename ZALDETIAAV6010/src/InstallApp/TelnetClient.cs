using System;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace ZALDETIA.AV6010.InstallApp
{
    /// <summary>
    /// Plain telnet client for a tunnel device's shell on TCP port 23. It logs in, then sends one
    /// command line at a time and reads the reply up to the shell's prompt. Option requests from
    /// the device are refused, so the session stays a plain line-by-line text session.
    /// </summary>
    public class TelnetClient
    {
        private const int m_nTelnetPort = 23;
        private const int m_nTimeoutInMSec = 5000;

        private const byte IAC = 255;
        private const byte DONT = 254;
        private const byte DO = 253;
        private const byte WONT = 252;
        private const byte WILL = 251;
        private const byte SB = 250;
        private const byte SE = 240;

        private TcpClient m_TcpClient = null;
        private NetworkStream m_NetworkStream = null;

        /// <summary>
        /// Returns 0 when logged in; -1 when the device cannot be reached, -2 without a login
        /// prompt, -3 without a password prompt and -4 when the login is refused.
        /// </summary>
        public int ConnectTelnetByIPAddr(string strIPAddr, string strUserName, string strPassword)
        {
            int nRetVal = 0;
            string strText = string.Empty;

            CloseTelnetSession();
            try
            {
                m_TcpClient = new TcpClient();
                IAsyncResult result = m_TcpClient.BeginConnect(IPAddress.Parse(strIPAddr), m_nTelnetPort, null, null);
                if (result.AsyncWaitHandle.WaitOne(m_nTimeoutInMSec, false) == false)
                {
                    CloseTelnetSession();
                    return -1;
                }
                m_TcpClient.EndConnect(result);
                m_NetworkStream = m_TcpClient.GetStream();

                if (ReadUntil(ref strText, false) != 0 || !strText.TrimEnd().EndsWith("login:"))
                {
                    nRetVal = -2;
                }
                else
                {
                    WriteLine(strUserName);
                    if (ReadUntil(ref strText, false) != 0 || !strText.TrimEnd().EndsWith("Password:"))
                    {
                        nRetVal = -3;
                    }
                    else
                    {
                        WriteLine(strPassword);
                        // A refused login ends with a new login prompt instead of the shell's.
                        if (ReadUntil(ref strText, true) != 0)
                        {
                            nRetVal = -4;
                        }
                    }
                }
            }
            catch (Exception)
            {
                nRetVal = -1;
            }

            if (nRetVal != 0)
            {
                CloseTelnetSession();
            }
            return nRetVal;
        }

        /// <summary>
        /// Sends one command line. With bWaitForPrompt the reply is everything the device prints
        /// up to its next prompt, without the echoed command and the prompt; otherwise it is what
        /// arrives within half a second. Returns -1 without a session, -2 when the prompt does not
        /// come back in time.
        /// </summary>
        public int SendTelnetCommand(string strCommand, ref string strReply, bool bWaitForPrompt)
        {
            strReply = string.Empty;
            if (m_NetworkStream == null)
            {
                return -1;
            }

            int nRetVal = 0;
            string strText = string.Empty;
            try
            {
                WriteLine(strCommand);
                if (bWaitForPrompt)
                {
                    nRetVal = (ReadUntil(ref strText, true) == 0) ? 0 : -2;
                    int nPromptStart = strText.LastIndexOf('\n');
                    strText = (nPromptStart >= 0) ? strText.Substring(0, nPromptStart + 1) : string.Empty;
                }
                else
                {
                    System.Threading.Thread.Sleep(500);
                    ReadAvailable(ref strText);
                }
            }
            catch (Exception)
            {
                nRetVal = -1;
            }

            strText = strText.Replace("\r", "");
            if (strText.StartsWith(strCommand + "\n"))
            {
                strText = strText.Substring(strCommand.Length + 1);
            }
            strReply = strText;
            return nRetVal;
        }

        public int CloseTelnetSession()
        {
            try
            {
                if (m_NetworkStream != null)
                {
                    WriteLine("exit");
                    m_NetworkStream.Close();
                }
            }
            catch (Exception)
            {
                // The device may already have closed its side; the socket is closed below anyway.
            }
            finally
            {
                if (m_TcpClient != null)
                {
                    m_TcpClient.Close();
                }
                m_NetworkStream = null;
                m_TcpClient = null;
            }
            return 0;
        }

        private void WriteLine(string strLine)
        {
            byte[] arrData = Encoding.ASCII.GetBytes(strLine + "\r\n");
            m_NetworkStream.Write(arrData, 0, arrData.Length);
        }

        /// <summary>
        /// Reads until the text ends with a prompt: a shell prompt ('#', '$' or '>') when
        /// bShellPrompt is set, otherwise one ending with ':'. A login prompt while waiting for the
        /// shell fails. Returns 0, or -1 after the timeout.
        /// </summary>
        private int ReadUntil(ref string strText, bool bShellPrompt)
        {
            strText = string.Empty;
            DateTime dtStart = DateTime.Now;
            while ((DateTime.Now - dtStart).TotalMilliseconds < m_nTimeoutInMSec)
            {
                if (ReadAvailable(ref strText) == 0)
                {
                    System.Threading.Thread.Sleep(20);
                    continue;
                }
                string strEnd = strText.TrimEnd(' ');
                if (strEnd.Length == 0)
                {
                    continue;
                }
                char chLast = strEnd[strEnd.Length - 1];
                if (bShellPrompt && strEnd.EndsWith("login:"))
                {
                    return -1;
                }
                if ((bShellPrompt && (chLast == '#' || chLast == '$' || chLast == '>')) || (!bShellPrompt && chLast == ':'))
                {
                    return 0;
                }
            }
            return -1;
        }

        /// <summary>
        /// Appends the text that has arrived and answers option requests with a refusal. Returns
        /// the number of bytes taken from the connection.
        /// </summary>
        private int ReadAvailable(ref string strText)
        {
            int nRead = 0;
            StringBuilder sb = new StringBuilder(strText);
            while (m_TcpClient.Available > 0)
            {
                byte[] arrData = new byte[m_TcpClient.Available];
                int nCount = m_NetworkStream.Read(arrData, 0, arrData.Length);
                nRead += nCount;
                for (int i = 0; i < nCount; i++)
                {
                    if (arrData[i] != IAC || i + 1 >= nCount)
                    {
                        sb.Append((char)arrData[i]);
                        continue;
                    }
                    byte btCommand = arrData[++i];
                    if (btCommand == IAC)
                    {
                        sb.Append((char)IAC);
                    }
                    else if ((btCommand == DO || btCommand == WILL) && i + 1 < nCount)
                    {
                        byte[] arrRefusal = { IAC, (btCommand == DO) ? WONT : DONT, arrData[++i] };
                        m_NetworkStream.Write(arrRefusal, 0, arrRefusal.Length);
                    }
                    else if (btCommand == DONT || btCommand == WONT)
                    {
                        i++;
                    }
                    else if (btCommand == SB)
                    {
                        while (i + 1 < nCount && !(arrData[i] == IAC && arrData[i + 1] == SE))
                        {
                            i++;
                        }
                        i++;
                    }
                }
            }
            strText = sb.ToString();
            return nRead;
        }
    }
}
