// Składowe Wspolne_RALSAZA: dymek podpowiedzi, okno na wierzch, wysyłka e-mail.
using System;
using System.Net;
using System.Net.Mail;
using System.Windows.Forms;

namespace KorektyZbiorczeSGT_COM
{
    public partial class Wspolne_RALSAZA
    {
        /// <summary>Dymek z tekstem przy kontrolce przez podaną liczbę sekund (blad: ikona ostrzeżenia).</summary>
        public static void TipShowUni(Control kontrolka, ToolTip tip, string tekst, bool blad, decimal sekundy)
        {
            // Does nothing when either the control or the tooltip is missing.
            if (kontrolka == null || tip == null) return;
            tip.IsBalloon = true;
            tip.ToolTipIcon = blad ? ToolTipIcon.Warning : ToolTipIcon.Info;
            // The balloon points at the centre of the control. The seconds are turned into
            // milliseconds and truncated, so 2.5 gives 2500 ms.
            tip.Show(tekst, kontrolka, kontrolka.Width / 2, kontrolka.Height / 2, (int)(sekundy * 1000));
        }

        /// <summary>Wyciąga okno na wierzch.</summary>
        public static void MeTopMost(Form form)
        {
            if (form == null) return;
            // Setting TopMost before Activate and clearing it right after brings the window to the
            // front once. Without the reset, the window would stay above all others.
            form.TopMost = true;
            form.Activate();
            form.TopMost = false;
        }

        /// <summary>Wysyła e-mail; zwraca "" gdy wysłany, inaczej opis błędu.</summary>
        public static string SendEmail(string od, string doKogo, string login, string haslo, string smtp, string tytul, string tresc,
            int port, string[] zalaczniki, bool html, bool ssl, string dw, string udw, string odpowiedzDo,
            bool potwierdzenieDostarczenia, bool priorytetWysoki, string nazwaNadawcy)
        {
            try
            {
                // Disposing the message also disposes its attachments, which releases the attached
                // files, and disposing the client closes the SMTP connection.
                using (MailMessage m = new MailMessage())
                using (SmtpClient klient = new SmtpClient(smtp, port))
                {
                    m.From = string.IsNullOrEmpty(nazwaNadawcy) ? new MailAddress(od) : new MailAddress(od, nazwaNadawcy);
                    // To.Add takes a comma-separated list of addresses. A malformed address
                    // throws, and the catch returns its message.
                    m.To.Add(doKogo);
                    if (!string.IsNullOrEmpty(dw)) m.CC.Add(dw);
                    if (!string.IsNullOrEmpty(udw)) m.Bcc.Add(udw);
                    if (!string.IsNullOrEmpty(odpowiedzDo)) m.ReplyToList.Add(odpowiedzDo);
                    m.Subject = tytul;
                    m.Body = tresc;
                    m.IsBodyHtml = html;
                    if (priorytetWysoki) m.Priority = MailPriority.High;
                    // Asks the server for delivery notifications on both success and failure.
                    if (potwierdzenieDostarczenia) m.DeliveryNotificationOptions = DeliveryNotificationOptions.OnSuccess | DeliveryNotificationOptions.OnFailure;
                    if (zalaczniki != null)
                        foreach (string plik in zalaczniki)
                            if (!string.IsNullOrEmpty(plik)) m.Attachments.Add(new Attachment(plik));
                    klient.EnableSsl = ssl;
                    // Credentials are set only when a login is given; without one they are left
                    // unset.
                    if (!string.IsNullOrEmpty(login)) klient.Credentials = new NetworkCredential(login, haslo);
                    klient.Send(m);
                }
                return "";
            }
            catch (Exception ex)
            {
                // Every failure, whether an address, a file or the SMTP send, comes back as the
                // exception text. Callers therefore detect success by an empty string.
                return ex.Message;
            }
        }
    }
}
