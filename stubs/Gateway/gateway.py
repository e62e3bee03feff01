#!/usr/bin/env python3
"""Stand-in for the telematics gateway web API (url_www, url_live, DriverCardURL, EDKURL).

The real gateway is a server that can't be had. This one keeps a state (devices, files waiting
per device, uploads, messages, jobs, status changes, driver cards, EDK posts) and answers from
it. Listens on 127.0.0.1 only.

Start:   python3 stubs/Gateway/gateway.py PORT [STATE.json]
         STATE.json is loaded at start (if it exists) and rewritten after every request.
Account: url_www = url_live = http://127.0.0.1:PORT/?   DriverCardURL = http://127.0.0.1:PORT/drivercard?
         EDKURL = http://127.0.0.1:PORT/edk   account/key = state "account"/"key".
Tests:   GET /_state returns the state as JSON; POST /_state with a JSON object merges its keys
         into the state (seed devices, files, ...).

Form API: POST k=v&k=v (URL-encoded) or multipart/form-data (dataoverip/send); the handler
is chosen by "module/action". Other POSTs (octet-stream, JSON) and the version service of the update
(POST .../currentversion.php, .../currentversionset.php; state "version") by the URL path, e.g. "drivercard".
Text replies are key:=value;... with return:=-1 on success.
State "fail": "<reason>" makes every form call answer return:=0;reason:=<reason>.

Extend: write  def h_<module>_<action>(st, f, body)  (f = form fields, body = raw bytes) that
reads/changes the state dict st and returns str (text reply), bytes (raw body), list/dict (JSON)
or (status, reply); it is found by name. Add the state key it uses to NEW_STATE.
"""
import json, os, sys, threading, base64, time, re
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qsl

NEW_STATE = {"account": "1234", "key": "geheim", "fail": None,
             "devices": [],      # {"id","name","catid","lat","lon","pos","timesheet","fms"}
             "categories": [],   # {"catid": int, "name"}
             "files": [],        # {"id","deviceid","filename","data","read"} waiting on the gateway
             "uploads": [],      # dataoverip/send: {"deviceid","serv","filename","data"}
             "messages": [],     # {"id","deviceid","data","dir": "to"|"from","read"}
             "jobs": [],         # {"jobid","deviceid","name","uniqueid","gpxpackage","duetime",...}
             "statuschanges": [],  # job/getstatus entries; extensions.read "0" = new
             "drivercards": [], "edk": [], "calls": [],
             # version service of the update (currentversion.php): the reply's keys
             "version": {"version": "", "art": "", "url": "", "username": "", "password": ""}}
LOCK = threading.Lock()
STATE = json.loads(json.dumps(NEW_STATE))
STATE_FILE = None


def esc(v):
    return str(v if v is not None else "").replace(":", "@@4@@").replace(";", "@@3@@")


def text(**kv):
    return ";".join("%s:=%s" % (k, esc(v)) for k, v in kv.items())


def next_id(items, key):
    return str(max([int(i.get(key, 0)) for i in items if str(i.get(key, "")).isdigit()] + [0]) + 1)


def now():
    return time.strftime("%Y-%m-%d %H:%M:%S")


# ---- form API handlers: h_<module>_<action>(state, fields, raw body) ----
def h_devices_list(st, f, b):
    devs = [d for d in st["devices"] if not f.get("deviceid") or d["id"] == f["deviceid"]]
    r = {"return": -1, "reason": "" if devs else "Keine Fahrzeuge", "anzahl": len(devs)}
    for i, d in enumerate(devs, 1):
        r["name%d" % i], r["id%d" % i] = d["name"], d["id"]
    return text(**r)


def h_gpsaccounts_get(st, f, b):
    # "Account testen" of the tray program: user and pwd were checked above.
    return text(**{"return": -1, "reason": "", "account": st["account"]})


def h_devices_getonepos(st, f, b):
    d = dev(st, f.get("deviceid"))
    return text(**{"return": -1, "reason": "", "lat": d.get("lat", ""), "lon": d.get("lon", "")}) if d \
        else text(**{"return": 0, "reason": "Fahrzeug unbekannt"})


def h_devices_get(st, f, b):
    d = dev(st, f.get("deviceid"))
    return "return:=-1;pos1:=" + d.get("pos", "") if d else text(**{"return": 0, "reason": "Fahrzeug unbekannt"})


def h_devicecategory_list(st, f, b):
    return [{"catid": c["catid"], "name": c["name"]} for c in st["categories"]]


def h_devicecategory_get(st, f, b):
    ids = [d["id"] for d in st["devices"] if str(d.get("catid")) == f.get("catid")]
    return text(**{"return": -1, "reason": "", "deviceid": ",".join(ids)})


FILE_FIELDS = ("id", "deviceid", "refid", "filename", "inout", "data", "writetime", "read",
               "readtime", "service", "uniqueid", "filesize")


def h_talnotix_list_talnotix(st, f, b):
    out = []
    for x in st["files"]:
        if (f.get("isread") is None or x.get("read", "0") == f["isread"]) and \
                (not f.get("deviceid") or x["deviceid"] == f["deviceid"]):
            out.append({k: str(x.get(k, "")) for k in FILE_FIELDS})
            out[-1].update(data="", read=x.get("read", "0"))
            out[-1]["filesize"] = str(len(x.get("data", "").encode()))
    return out


def h_talnotix_list(st, f, b):
    # pusf_get_filelist: mode = isread filter ("0" unread, "1" read)
    return h_talnotix_list_talnotix(st, dict(f, isread=f.get("mode")), b)


def h_talnotix_get(st, f, b):
    x = [x for x in st["files"] if str(x["id"]) == f.get("dataid")]
    return x[0].get("data", "").encode() if x else text(**{"return": 0, "reason": "Datei unbekannt"})


def set_read(st, f, val):
    for x in st["files"]:
        if str(x["id"]) == f.get("remoteid"):
            x["read"], x["readtime"] = val, now()
    return text(**{"return": -1})


h_talnotix_set_read = lambda st, f, b: set_read(st, f, "1")
h_talnotix_set_unread = lambda st, f, b: set_read(st, f, "0")


def h_dataoverip_send(st, f, b):
    if dev(st, f.get("deviceid")) is None:
        return text(**{"return": 0, "reason": "Fahrzeug unbekannt"})
    st["uploads"].append({"deviceid": f.get("deviceid"), "serv": f.get("serv"),
                          "filename": f.get("filename", ""), "data": f.get("file", f.get("data", ""))})
    return text(**{"return": -1})


def h_message_send(st, f, b):
    mid = next_id(st["messages"], "id")
    st["messages"].append({"id": mid, "deviceid": f.get("deviceid"), "data": f.get("data"),
                           "data64": f.get("data64"), "dir": "to", "read": "0", "ts": now()})
    return text(**{"return": -1, "reason": "", "anzahl": 1, "template": "", "job1": mid})


def h_message_list(st, f, b):
    ms = [m for m in st["messages"] if m.get("dir") == "from" and m.get("deviceid") == f.get("deviceid")
          and (f.get("newonly") != "1" or m.get("read", "0") == "0")][:int(f.get("maxcount") or 1000)]
    r = {"return": -1, "anzahl": len(ms), "anz2": len(ms)}
    for i, m in enumerate(ms, 1):
        r["id%d" % i], r["daten%d" % i] = m["id"], "utf8\r\n" + m.get("data", "")  # text after a CRLF, as in the REST list
        r["ts%d" % i], r["gel%d" % i] = m.get("ts", now()), m.get("read", "0")
    return text(**r) + ";ende:="


def h_message_read(st, f, b):
    for m in st["messages"]:
        if m["id"] == f.get("messageid"):
            m["read"] = "1"
    return text(**{"return": -1})


def h_tour_send(st, f, b):
    jid = next_id(st["jobs"], "jobid")
    job = {k: v for k, v in f.items() if k not in ("module", "action", "user", "pwd", "nozlib")}
    job.update(jobid=jid, action=f["module"] + "/" + f["action"])
    st["jobs"].append(job)
    return text(**{"return": -1, "reason": "", "jobid1": jid})


h_tour_save = h_job_save = h_tour_send


def h_job_list(st, f, b):
    if f.get("uniqueid") is None and f.get("deviceid"):
        # without uniqueid: the device's jobs (up to count) as jobid1..n
        j = [j for j in st["jobs"] if j.get("deviceid") == f["deviceid"]][:int(f.get("count") or 100)]
        return text(**dict({"return": -1}, **{"jobid%d" % i: x["jobid"] for i, x in enumerate(j, 1)}))
    j = [j for j in st["jobs"] if j.get("uniqueid") == f.get("uniqueid")]
    return text(**{"return": -1, "jobid1": j[-1]["jobid"] if j else ""})


def h_job_delete(st, f, b):
    devs = (f.get("deviceid") or "").split(",")
    st["jobs"] = [j for j in st["jobs"] if not (j["jobid"] == f.get("jobid") or
                                                 (f.get("jobid") == "all" and j.get("deviceid") in devs))]
    return text(**{"return": -1, "reason": ""})


def h_job_getstatus(st, f, b):
    sc = [s for s in st["statuschanges"]
          if (f.get("mode") != "new" or s.get("extensions", {}).get("read", "0") == "0")
          and (not f.get("jobid") or s.get("jobid") == f["jobid"])
          and (not f.get("device") or s.get("deviceid") == f["device"])]
    return {"return": "-1", "statuschanges": sc}


def h_job_readstatus(st, f, b):
    for s in st["statuschanges"]:
        if s.get("extensions", {}).get("jobstatusid") == f.get("jobstatusid"):
            s["extensions"]["read"] = "1"
    return text(**{"return": -1})


def gpx_ext(job):
    """Top-level <extensions> of a job's GPX package as a dict (TourID, StationID, uniqueid, ...)."""
    import xml.etree.ElementTree as ET
    try:
        e = ET.fromstring(job.get("gpxpackage", "")).find("extensions")
        return {c.tag: c.text or "" for c in e} if e is not None else {}
    except ET.ParseError:
        return {}


def h_job_get(st, f, b):
    j = next((j for j in st["jobs"] if j["jobid"] == f.get("jobid")), None)
    if j is None:
        return {"return": "0", "reason": "Auftrag unbekannt"}
    if f.get("mode") == "extensions":
        return {"return": "-1", "extensions": dict(gpx_ext(j), jobid=j["jobid"])}
    return dict({k: str(v) for k, v in j.items() if k != "gpxpackage"},
                gpx=base64.b64encode(j.get("gpxpackage", "").encode()).decode())


def h_timesheet_get(st, f, b):
    # device "timesheet": [{work,drive,rest,pause,date}]; the reader takes entries 1..count+1
    days = (dev(st, f.get("deviceid")) or {}).get("timesheet", [])
    r = {"return": "-1"}
    r.update(("d%d" % i, d) for i, d in enumerate(days))
    r["count"] = str(len(days) - 1)
    return r


def h_fms_getlive(st, f, b):
    # device "fms": {field: value}; the reader takes the first value of the reply
    want = [x for x in (f.get("fields") or "").replace("|", ",").split(",") if x]
    fms = (dev(st, f.get("deviceid")) or {}).get("fms", {})
    return {"fms": {k: v for k, v in fms.items() if not want or k in want}, "return": "-1"}


def g_received(st, q):
    """GET .../dataoverip/message/list/received (account url_received): [meta, rows], a row being
    [id, "utf8" CRLF text, ts, read, deviceid] of the messages from the devices received (ts, UTC) in
    from <= ts < to, limit rows from msgOffset on; a message without ts is taken as received now."""
    if q.get("user") != st["account"] or q.get("password") != st["key"]:
        return [{"error": "Benutzer oder Passwort falsch"}]
    devs = [d for d in (q.get("devices") or "").split(",") if d]
    ms = [m for m in st["messages"] if m.get("dir") == "from" and (not devs or m["deviceid"] in devs)]
    for m in ms:
        m.setdefault("ts", time.strftime("%Y-%m-%d %H:%M:%S", time.gmtime()))
    rows = [[int(m["id"]), "utf8\r\n" + m.get("data", ""), m["ts"], m.get("read", "0") == "1", int(m["deviceid"])]
            for m in ms if q.get("from", "") <= m["ts"] < q.get("to", "9999")
            and (q.get("newOnly") != "true" or m.get("read", "0") == "0")][int(q.get("msgOffset") or 0):][:int(q.get("limit") or 1000)]
    return [{"count": len(rows)}, rows]


def h_task_set(st, f, b):
    """Saves the task (geoobject of type task; Base64 fields kept as sent). The reply is zlib data behind a
    4-character prefix, bytes as Latin-1 characters with NUL, ';' and ':' as @@1@@, @@3@@, @@4@@."""
    import zlib
    tasks = st.setdefault("tasks", [])
    t = next((t for t in tasks if f.get("taskid") and t.get("taskid") == f["taskid"]), None)
    if t is None:
        t = {"geoobjectid": next_id(tasks, "geoobjectid")}
        tasks.append(t)
    t.update({k: v for k, v in f.items() if k not in ("module", "action", "user", "pwd", "nozlib")})
    z = zlib.compress(text(**{"return": -1, "reason": "", "id": t["geoobjectid"]}).encode()).decode("latin-1")
    return ("ZLIB" + z.replace("\0", "@@1@@").replace(";", "@@3@@").replace(":", "@@4@@")).encode("latin-1")


def h_geoobject_list(st, f, b):
    ts = [t for t in st.get("tasks", []) if f.get("type") in (None, "task")]
    r = {"return": -1, "anzahl": len(ts)}
    r.update(("geoobjectid%d" % i, t["geoobjectid"]) for i, t in enumerate(ts, 1))
    return text(**r)


def h_geoobject_delete(st, f, b):
    ids = (f.get("geoobjectid") or "").split(",")
    n = len(st.get("tasks", []))
    st["tasks"] = [t for t in st.get("tasks", []) if t["geoobjectid"] not in ids]
    return text(**{"return": -1, "reason": "", "anzahl": n - len(st["tasks"])})


# ---- non-form endpoints, chosen by the URL path ----
def p_drivercard(st, q, b):
    if q.get("user") != st["account"] or q.get("password") != st["key"]:
        return 401, "unauthorized"
    st["drivercards"].append({"driverCardID": q.get("driverCardID"), "size": len(b),
                              "data": base64.b64encode(b).decode()})
    return 200, "ok"


def p_edk(st, q, b):
    o = json.loads(b.decode("utf-8-sig"))
    if str(o.get("user")) != st["account"] or o.get("password") != st["key"]:
        return 401, "unauthorized"
    st["edk"].append(o)
    return 200, "ok"


def p_currentversion(st, q, b):
    return st["version"]


def p_currentversionset(st, q, b):
    f = dict(kv.split("=", 1) for kv in b.decode("utf-8-sig").split("&") if "=" in kv)
    st["version"].update({k: v for k, v in f.items() if k in st["version"]})
    return st["version"]


def dev(st, did):
    return next((d for d in st["devices"] if d["id"] == did), None)


def parse_multipart(body, ctype):
    bnd = re.search(r"boundary=([^;,\s]+)", ctype).group(1).encode()
    fields = {}
    for part in body.split(b"--" + bnd)[1:]:
        if part.startswith(b"--"):
            break
        sep = b"\r\n\r\n" if b"\r\n\r\n" in part else b"\n\n"
        head, _, data = part.lstrip(b"\r\n").partition(sep)
        data = data[:-2] if data.endswith(b"\r\n") else data[:-1] if data.endswith(b"\n") else data
        name = re.search(rb'name="([^"]*)"', head).group(1).decode()
        fn = re.search(rb'filename="([^"]*)"', head)
        if fn:
            fields["filename"] = re.split(r"[\\/]", fn.group(1).decode("utf-8", "replace"))[-1]
        fields[name] = data.decode("utf-8", "replace")
    return fields


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def reply(self, status, body, ctype="text/plain; charset=utf-8"):
        if isinstance(body, str):
            body = body.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def read_body(self):
        if self.headers.get("Transfer-Encoding", "").lower() == "chunked":
            out = b""
            while True:
                n = int(self.rfile.readline().split(b";")[0], 16)
                out += self.rfile.read(n)
                self.rfile.readline()
                if n == 0:
                    return out
        return self.rfile.read(int(self.headers.get("Content-Length") or 0))

    def do_GET(self):
        url = urlsplit(self.path)
        h = globals().get("g_" + url.path.strip("/").split("/")[-1])
        with LOCK:
            if h:
                self.reply(200, json.dumps(h(STATE, dict(parse_qsl(url.query, keep_blank_values=True)))), "application/json")
            else:
                self.reply(200, json.dumps(STATE, indent=1), "application/json")

    def do_POST(self):
        body = self.read_body()
        url = urlsplit(self.path)
        ctype = self.headers.get("Content-Type", "")
        ph = globals().get("p_" + url.path.strip("/").split("/")[-1].replace(".php", ""))
        with LOCK:
            if url.path == "/_state":
                STATE.update(json.loads(body or b"{}"))
                res = (200, json.dumps(STATE))
            elif ph is None and (ctype.startswith("multipart/") or ctype.startswith("application/x-www-form-urlencoded")):
                if ctype.startswith("multipart/"):
                    f = parse_multipart(body, ctype)
                else:
                    f = dict(parse_qsl(body.decode("utf-8-sig"), keep_blank_values=True))
                key = "%s/%s" % (f.get("module"), f.get("action"))
                STATE["calls"] = (STATE["calls"] + [{k: v for k, v in f.items() if k not in ("pwd", "file")}])[-500:]
                h = globals().get("h_" + key.replace("/", "_"))
                if STATE.get("fail"):
                    res = text(**{"return": 0, "reason": STATE["fail"]})
                elif f.get("user") != STATE["account"] or f.get("pwd") != STATE["key"]:
                    res = text(**{"return": 0, "reason": "Benutzer oder Passwort falsch"})
                elif h is None:
                    res = text(**{"return": 0, "reason": "unbekannte Aktion " + key})
                else:
                    res = h(STATE, f, body)
            else:
                res = ph(STATE, dict(parse_qsl(url.query)), body) if ph else (404, "unbekannt")
            if STATE_FILE:
                with open(STATE_FILE + ".tmp", "w") as fh:
                    json.dump(STATE, fh, indent=1)
                os.replace(STATE_FILE + ".tmp", STATE_FILE)
        status, res = res if isinstance(res, tuple) else (200, res)
        if isinstance(res, (list, dict)):
            self.reply(status, json.dumps(res), "application/json")
        else:
            self.reply(status, res)

    def log_message(self, *a):
        pass


if __name__ == "__main__":
    port = int(sys.argv[1])
    if len(sys.argv) > 2:
        STATE_FILE = sys.argv[2]
        if os.path.exists(STATE_FILE):
            with open(STATE_FILE) as fh:
                STATE.update(json.load(fh))
    srv = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    print("gateway stand-in on 127.0.0.1:%d" % srv.server_address[1], flush=True)
    srv.serve_forever()
