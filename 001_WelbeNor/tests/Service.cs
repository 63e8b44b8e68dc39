using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Text;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WelbeNor.Tests
{
    /// <summary>
    /// The built WelbeNor.exe run by mono-service with its own config, and a WebSocket client on
    /// the address that config names. Its stderr, where the reader stand-in reports device
    /// actions, is kept.
    /// </summary>
    public sealed class Service : IDisposable
    {
        private readonly Process process;
        private readonly ClientWebSocket client = new ClientWebSocket();
        private readonly List<string> errors = new List<string>();
        private readonly string lockFile = Path.Combine(Path.GetTempPath(), "WelbeNor-" + Guid.NewGuid() + ".lock");

        /// <summary>The WebSocket address that the service's config names.</summary>
        public readonly Uri Address;

        public Service()
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WelbeNor.exe");
            var settings = ConfigurationManager.OpenExeConfiguration(exe).AppSettings.Settings;
            string ip = settings["APWebSocketIP"].Value;
            int port = int.Parse(settings["APWebSocketPort"].Value);
            process = Process.Start(new ProcessStartInfo("mono-service", "--no-daemon -l:" + lockFile + " \"" + exe + "\"")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                WorkingDirectory = Path.GetDirectoryName(exe)
            });
            process.ErrorDataReceived += (s, e) => { lock (errors) errors.Add(e.Data); };
            process.BeginErrorReadLine();
            for (int i = 0; ; i++)
            {
                try
                {
                    new TcpClient(ip, port).Close();
                    break;
                }
                catch (SocketException) when (i < 100)
                {
                    Thread.Sleep(100);
                }
            }
            Address = new Uri("ws://" + ip + ":" + port + "/");
            client.ConnectAsync(Address, CancellationToken.None).Wait();
        }

        public void Post(string frame)
        {
            Post(client, frame);
        }

        private static void Post(ClientWebSocket client, string frame)
        {
            byte[] data = Encoding.ASCII.GetBytes(frame);
            client.SendAsync(new ArraySegment<byte>(data), WebSocketMessageType.Text, true, CancellationToken.None).Wait();
        }

        /// <summary>Sends one frame and returns the service's answer.</summary>
        public string Send(string frame)
        {
            return Send(client, frame);
        }

        /// <summary>Sends one frame on another client and returns the service's answer.</summary>
        public static string Send(ClientWebSocket client, string frame)
        {
            Post(client, frame);
            var buffer = new byte[4096];
            var reply = client.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None);
            Assert.True(reply.Wait(5000), "no answer to " + frame);
            return Encoding.ASCII.GetString(buffer, 0, reply.Result.Count);
        }

        /// <summary>Sends the frame for a command and its hex parameters, and returns the answer.</summary>
        public string Call(int command, string parameters = "")
        {
            return Send("02" + (parameters.Length / 2 + 1).ToString("X2") + command.ToString("X2") + parameters + "03");
        }

        /// <summary>The answer to a command that succeeded with this hex data.</summary>
        public static string Ok(int command, string data = "")
        {
            return "02" + (data.Length / 2 + 2).ToString("X2") + command.ToString("X2") + "00" + data + "03";
        }

        /// <summary>The answer to a command that failed with this code.</summary>
        public static string Err(int command, int code)
        {
            return "0202" + command.ToString("X2") + ((byte)code).ToString("X2") + "03";
        }

        /// <summary>Asserts that the reader refuses the command: an error answer, whatever its code.</summary>
        public void Refused(int command, string parameters = "")
        {
            Assert.Matches("^0202" + command.ToString("X2") + "(?!00)[0-9A-F]{2}03$", Call(command, parameters));
        }

        /// <summary>Opens the reader's port.</summary>
        public void Connect()
        {
            Assert.Equal(Ok(0x15), Call(0x15, "00000000"));
        }

        /// <summary>Whether the service's stderr shows this line within a few seconds.</summary>
        public bool Logged(string line)
        {
            for (int i = 0; i < 50; i++)
            {
                lock (errors)
                {
                    if (errors.Contains(line))
                        return true;
                }
                Thread.Sleep(100);
            }
            return false;
        }

        public void Dispose()
        {
            client.Abort();
            process.Kill();
            process.WaitForExit();
            File.Delete(lockFile);
        }
    }
}
