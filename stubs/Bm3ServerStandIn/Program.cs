// Stand-in for the Bridgemate 3 server device: listens on 127.0.0.1:8999 (or --port N), answers each
// request frame of a connection in turn, and takes table-terminal actions from standard input.
using System.Net;
using System.Net.Sockets;
using Bm3ServerStandIn;

var port = 8999;
for (var i = 0; i + 1 < args.Length; i++)
    if (args[i] == "--port") port = int.Parse(args[i + 1]);

var device = new Device();
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine($"listening on 127.0.0.1:{port}");

_ = Task.Run(() =>
{
    for (string line; (line = Console.ReadLine()) != null;)
        if (device.Terminal(line) is { } answer) Console.WriteLine(answer);
});

while (true)
    _ = Serve(await listener.AcceptTcpClientAsync());

async Task Serve(TcpClient client)
{
    using (client)
    {
        var stream = client.GetStream();
        try
        {
            while (true)
            {
                var (cmd, payload, error) = await Frame.ReadAsync(stream);
                var (code, data) = error == null ? device.Handle(cmd, payload) : Device.Fail(2, error);
                await stream.WriteAsync(Frame.Build(code, data));
            }
        }
        catch (Exception e) when (e is EndOfStreamException or IOException or InvalidDataException)
        {
            // The client went away or sent a frame that cannot be followed: close this connection.
        }
    }
}
