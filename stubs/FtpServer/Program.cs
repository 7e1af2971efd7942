// Stand-in for the publisher's update server (FTP), which cannot be had here: the served FubarDev.FtpServer
// serving one folder on 127.0.0.1 to one user, as Telechargement/FTPOnyx reach it.
// Usage: mono FtpServer.exe <port> <folder> <user> <password>   (Ctrl-C stops it)
using System;
using System.Security.Claims;
using System.Threading;
using System.Threading.Tasks;
using FubarDev.FtpServer;
using FubarDev.FtpServer.AccountManagement;
using FubarDev.FtpServer.Features;
using FubarDev.FtpServer.FileSystem.DotNet;
using Microsoft.Extensions.DependencyInjection;

namespace FtpServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 4)
            {
                Console.Error.WriteLine("usage: FtpServer.exe <port> <folder> <user> <password>");
                return 2;
            }
            var services = new ServiceCollection();
            services.Configure<DotNetFileSystemOptions>(o => o.RootPath = args[1]);
            services.Configure<FtpServerOptions>(o => { o.ServerAddress = "127.0.0.1"; o.Port = int.Parse(args[0]); });
            services.AddFtpServer(b => b.UseDotNetFileSystem());
            services.AddSingleton<IMembershipProvider>(new UnUtilisateur(args[2], args[3]));
            services.AddSingleton<IFtpMiddleware, CommandeSuivanteApresLaCourante>();
            using (var provider = services.BuildServiceProvider())
            {
                var host = provider.GetRequiredService<IFtpServerHost>();
                // StartAsync ends before the port is open: the server says it listens once its listener has started.
                var ecoute = new ManualResetEventSlim();
                provider.GetRequiredService<IFtpServer>().ListenerStarted += (s, e) => ecoute.Set();
                host.StartAsync(CancellationToken.None).Wait();
                if (!ecoute.Wait(TimeSpan.FromSeconds(30)))
                {
                    Console.Error.WriteLine("the FTP server did not start listening on port " + args[0]);
                    return 1;
                }
                Console.WriteLine("Listening on 127.0.0.1:" + args[0]);
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                stop.WaitOne();
                host.StopAsync(CancellationToken.None).Wait();
            }
            return 0;
        }
    }

    /// <summary>The one account of the server: its user name and password.</summary>
    public class UnUtilisateur : IMembershipProvider
    {
        private readonly string _nom, _motDePasse;

        public UnUtilisateur(string nom, string motDePasse)
        {
            _nom = nom;
            _motDePasse = motDePasse;
        }

        public Task<MemberValidationResult> ValidateUserAsync(string username, string password)
        {
            if (username != _nom || password != _motDePasse)
                return Task.FromResult(new MemberValidationResult(MemberValidationStatus.InvalidLogin));
            var identite = new ClaimsIdentity(new[] { new Claim(ClaimTypes.Name, username) }, "ftp");
            return Task.FromResult(new MemberValidationResult(MemberValidationStatus.AuthenticatedUser, new ClaimsPrincipal(identite)));
        }
    }

    /// <summary>
    /// FubarDev runs the commands it can abort (RNFR, RETR, LIST...) in the background and answers the next one with
    /// "503 Parallel commands aren't allowed" until it has seen that task end, a moment after its reply is sent: a client
    /// sending RNTO as soon as it reads the 350 of RNFR is refused. The next command (ABOR aside) waits for that task.
    /// </summary>
    public class CommandeSuivanteApresLaCourante : IFtpMiddleware
    {
        public async Task InvokeAsync(FtpContext context, FtpRequestDelegate next)
        {
            var features = context.Connection.Features;
            var enCours = features.Get<IBackgroundTaskLifetimeFeature>();
            if (enCours != null && !string.Equals(context.Command.Name, "ABOR", StringComparison.OrdinalIgnoreCase))
            {
                await Task.WhenAny(enCours.Task).ConfigureAwait(false);
                features.Set<IBackgroundTaskLifetimeFeature>(null);
            }
            await next(context).ConfigureAwait(false);
        }
    }
}
