/*
 * Mails a notice that a scheduled task was deactivated, using the SMTP settings of the global
 * connection. If no settings exist, nothing is sent. If sending fails, the error goes into the
 * task's Memo and is not thrown, so deactivation itself never fails because of the mail.
 */
using System;
using System.Text;
using System.Net;
using System.Net.Mail;
using belnetor.Shared;
using belnetor.Shared.Data;

namespace belnetor.GeplanteAufgaben.Notification {
	public class EmailNotification {
		public static void NotifyDeactivation(Task task) {
			try {
				SmtpConfigItem config = SmtpConfigData.Get(ConnectionsManager.Instance.GlobalConnection.GetDbConnection());
				if (config == null)
					return;

                SmtpClient smtp = new SmtpClient(config.Host) {
                    Port = config.Port,                    
                    Credentials = new NetworkCredential(config.User, config.Password),
                    EnableSsl = config.EnableSsl,
                };

				StringBuilder body = new StringBuilder();
				body.AppendLine("Geplante Aufgabe: '" + task.Name + "' für Verbindung '" + task.ConnectionName + "' deaktiviert!");
				// Memo already contains the reason, including the " Deactivated!" suffix that
				// IncrementFailureCounter appends.
				body.AppendLine("Grund: " + task.Memo);

				smtp.Send(config.From, config.To, "Geplante Aufgabe deaktiviert.", body.ToString());
			} catch (Exception ee) {
				// The error text is appended directly to the existing Memo, without a separator.
				task.Memo += "Senden der E-Mail fehlgeschlagen '" + ee.Message + "'";
			}
		}
	}
}
