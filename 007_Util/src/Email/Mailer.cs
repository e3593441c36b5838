/*
 * Validates a mail request, builds an HTML message and sends it over SMTP, reporting every outcome
 * as a Result rather than throwing. SendAsync checks the inputs and parses the recipients, then
 * hands a new SmtpClient to SendMailAsync. SendMailAsync tries security modes in a fixed order
 * until one connects. Authentication, sending and disconnecting happen only after that connection
 * succeeds.
 */
using System.Net.Security;
using MailKit.Net.Smtp;
using MailKit.Security;
using MimeKit;
using Util;
using Util.Extensions;
using Log = Util.Log;

namespace Util.Email;

/// <summary>
///     Static class for handling SMTP (mail) sending needs.
/// </summary>
public static class Mailer
{
	/// <summary>
	///     Sends email to recipient(s).
	/// </summary>
	/// <param name="settings">The settings for the SMtp server and the message</param>
	/// <param name="subject">Message subject</param>
	/// <param name="body">Email body</param>
	/// <returns>Result</returns>
	public static async Task<Result> SendAsync(MailerSettings settings, string subject,
		string body)
	{
		try
		{
			// The first missing value ends the call with its own message, before any connection is
			// made.
			if (settings.From.IsNullOrWhiteSpace()) return Result.Failure("Sender address is required.", Log.EmailError);
			if (settings.Server.IsNullOrWhiteSpace()) return Result.Failure("Mail Server is required.", Log.EmailError);
			if (settings.To.IsNullOrWhiteSpace())
				return Result.Failure("Recipient address is required.", Log.EmailError);
			if (subject.IsNullOrWhiteSpace()) return Result.Failure("Message subject is required.", Log.EmailError);
			if (body.IsNullOrWhiteSpace()) return Result.Failure("Mail body is required.", Log.EmailError);

			var toMailAddrs = settings.To.Replace(';', ',')
				.Replace(' ', ',')
				.Split(',')
				.Select(m => m.Trim())
				.Where(m => m.HasContent())
				.Select(m => new MailboxAddress(m, m))
				.ToArray();
			// Reached when To holds only separators, such as ";  ,", which passes the whitespace
			// check above but leaves no address.
			if (toMailAddrs.Length == 0) return Result.Failure($"{settings.To} is not a valid email address.", Log.EmailError);

			// Falls back to the sender address as the display name when FromName has no content.
			var from = new MailboxAddress(
				settings.FromName.HasContent() ? settings.FromName : settings.From,
				settings.From);
			// Only the exact Environment.NewLine sequence becomes a line break, because the part
			// is sent as HTML and plain newlines would not show.
			var mailBody = new TextPart("html") { Text = body.Replace(Environment.NewLine, "<br />") };

			var mail = new MimeMessage();
			mail.From.Add(from);
			mail.To.AddRange(toMailAddrs);

			mail.Subject = subject;
			mail.Body = mailBody;

			using var smtp = new SmtpClient();
			// Certificates are accepted only when validation reports no SSL policy errors.
			smtp.ServerCertificateValidationCallback = (s, c, h, e) => e == SslPolicyErrors.None;
			// On failure this returns the combined connection messages, and nothing is sent.
			var result = await SendMailAsync(settings, smtp);
			if (!result) return result;

			// Authentication runs only on an open connection and only when a username is given;
			// the password is passed as it is.
			if (settings.Username.HasContent())
				result = await smtp.AuthenticateAsync(settings.Username, settings.Password)
					.TryTask("Unable to authenticate with the mail server");
			if (!result) return result;

			// Send errors are not wrapped by TryTask, so they reach the catch below.
			// DisconnectAsync(true) sends QUIT before it closes the connection.
			await smtp.SendAsync(mail);
			await smtp.DisconnectAsync(true);
			return result;
		}
		catch (Exception e)
		{
			return Result.Failure(e, Log.EmailError);
		}
	}

	/// <summary>
	///	 Internal method for connecting to the mail server.
	/// </summary>
	/// <param name="settings">The email settings</param>
	/// <param name="smtp">The SMTP client.</param>
	/// <returns></returns>
	private static async Task<Result> SendMailAsync(MailerSettings settings,
		SmtpClient smtp)
	{
		// Collects the outcome of every attempt, successful or not, for the combined failure
		// message.
		var results = new List<Result>();
		if (settings.Ssl)
		{
			// Each attempt runs only while the client is still unconnected. In MailKit,
			// ConnectAsync with true connects with SSL from the start.
			if (!smtp.IsConnected)
				await ConnectAsync(true, "Unable to connect to the mail server using SSL");
			if (!smtp.IsConnected)
				await ConnectWithOptionsAsync(SecureSocketOptions.StartTls, "Unable to connect to the mail server using StartTls");
			if (!smtp.IsConnected)
				// None or unspecified secure socket level, will use SSL/TLS if the server supports it.
				await ConnectWithOptionsAsync(SecureSocketOptions.Auto, "Unable to connect to the mail server using Auto");
			if (!smtp.IsConnected)
				await ConnectWithOptionsAsync(SecureSocketOptions.SslOnConnect,
					"Unable to connect to the mail server using SslOnConnect");
			if (!smtp.IsConnected)
				await ConnectWithOptionsAsync(SecureSocketOptions.StartTlsWhenAvailable,
					"Unable to connect to the mail server using StartTlsWhenAvailable");
		}
		else
		{
			if (!smtp.IsConnected)
				// No encryption will be used.
				await ConnectWithOptionsAsync(SecureSocketOptions.None, "Unable to connect to the mail server using None");
			if (!smtp.IsConnected)
				// Sometimes non exchange servers offer encryption in some form, even if you don't want it.
				await ConnectAsync(false, "Unable to connect to the mail server without SSL");
		}

		if (settings.Ssl && smtp.IsConnected && !smtp.IsSecure)
		{
			await smtp.DisconnectAsync(true);
			results.Add(Result.Failure("The connection to the mail server is not encrypted", Log.EmailError));
		}

		// For example, after five failed attempts in the SSL branch, the message lists all five of
		// their messages, one per line.
		var result = !smtp.IsConnected
			? Result.Failure($"All have failed{Environment.NewLine}{results.Select(r => r.Message).Join(Environment.NewLine)}",
				Log.EmailError)
			: Result.Successful;
		return result;

		// These local helpers share settings, smtp and results, so each attempt is recorded in the
		// order it was made.
		async Task ConnectAsync(bool wantSsl, string message)
		{
			results.Add(await smtp.ConnectAsync(settings.Server, settings.Port, wantSsl).TryTask(message));
		}

		async Task ConnectWithOptionsAsync(SecureSocketOptions options, string message)
		{
			results.Add(await smtp.ConnectAsync(settings.Server, settings.Port, options).TryTask(message));
		}
	}
}

/// <summary>
///     Settings for the mailer
/// </summary>
public record MailerSettings
{
	/// <summary>
	///     Construct the settings
	/// </summary>
	/// <param name="to">The recipient email address</param>
	/// <param name="from">The from email address</param>
	/// <param name="server">The stmp server to use</param>
	/// <param name="port">The port to use for the SMTP client</param>
	/// <param name="ssl">True if there is to be sent with SSL/TLS encryption</param>
	public MailerSettings(string to, string from, string server, int port, bool ssl)
	{
		// FromName, Username and Password are left null here; FromName can still be set
		// afterwards.
		To = to;
		From = from;
		Server = server;
		Port = port;
		Ssl = ssl;
	}

	public MailerSettings(string to, string from, string server, int port, bool ssl, string username, string password) :
		this(to, from, server, port, ssl)
	{
		Username = username;
		Password = password;
	}

	/// <summary>
	///	 The recipient email address
	/// </summary>
	public string To { get; init; }

	/// <summary>
	///	 The from email address
	/// </summary>
	public string From { get; init; }

	/// <summary>
	///	 The name of the sender..
	/// </summary>
	public string? FromName { get; set; }

	/// <summary>
	///	 The stmp server to use
	/// </summary>
	public string Server { get; init; }

	/// <summary>
	///	 The port to use for the SMTP client
	/// </summary>
	public int Port { get; init; }

	/// <summary>
	///	 True if there is to be sent with SSL/TLS encryption
	/// </summary>
	public bool Ssl { get; init; }

	/// <summary>
	///	 The SMTP server username if required.
	/// </summary>
	public string? Username { get; init; }

	/// <summary>
	///	The SMTP server password if required.
	/// </summary>
	public string? Password { get; init; }
}
